' Describes a private person as a contact: Contact's shared fields plus names, gender, birth date,
' nationality, language, photo, mailing consent and two identification lists. Every property is a
' plain field accessor, so all behavior comes from the XML attributes. Optional value-typed data
' follows the XmlSerializer Specified pattern: a value is written only when its flag is True, and
' reading XML sets the flag when the element is present. The identification lists hold
' Identification subtypes, which the serializer tells apart by xsi:type.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class B2CContact
    Inherits Contact

    Private titleField As String

    Private firstNameField As String

    Private additionalFirstNameField As String

    Private lastNameField As String

    Private additionalLastNameField As String

    Private middleNameField As String

    ''' <summary>
    ''' Gender and GenderSpecified work as a pair. Code that sets Gender must also set
    ''' GenderSpecified to True, or the value is dropped on serialization. When reading, check the
    ''' flag first, because an absent element leaves the enum at its default.
    ''' </summary>
    Private genderField As GenderTypeEnum

    Private genderFieldSpecified As Boolean

    ''' <summary>
    ''' BirthDate is Date.MinValue when no element was read, so BirthDateSpecified, not the value,
    ''' tells whether a birth date exists.
    ''' </summary>
    Private birthDateField As Date

    Private birthDateFieldSpecified As Boolean

    Private nationalityField As CountryCodeEnum

    Private nationalityFieldSpecified As Boolean

    Private languageField As LanguageCodeEnum

    Private languageFieldSpecified As Boolean

    ''' <summary>
    ''' When Photo is Nothing, the element is left out of the XML.
    ''' </summary>
    Private photoField As Image

    ''' <summary>
    ''' On the wire this is three-valued. It is absent while AcceptsMailingSpecified is False, and
    ''' otherwise true or false, so no answer stays distinct from an explicit false.
    ''' </summary>
    Private acceptsMailingField As Boolean

    Private acceptsMailingFieldSpecified As Boolean

    ''' <summary>
    ''' The primary and secondary identifications are separate arrays, and nothing here links them.
    ''' A Nothing array omits its wrapper element entirely, while an empty array writes an empty
    ''' wrapper.
    ''' </summary>
    Private primaryIdentificationsField() As Identification

    Private secondaryIdentificationsField() As Identification

    Public Property Title() As String
        Get
            Return Me.titleField
        End Get
        Set
            Me.titleField = value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return Me.firstNameField
        End Get
        Set
            Me.firstNameField = value
        End Set
    End Property

    Public Property AdditionalFirstName() As String
        Get
            Return Me.additionalFirstNameField
        End Get
        Set
            Me.additionalFirstNameField = value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return Me.lastNameField
        End Get
        Set
            Me.lastNameField = value
        End Set
    End Property

    Public Property AdditionalLastName() As String
        Get
            Return Me.additionalLastNameField
        End Get
        Set
            Me.additionalLastNameField = value
        End Set
    End Property

    Public Property MiddleName() As String
        Get
            Return Me.middleNameField
        End Get
        Set
            Me.middleNameField = value
        End Set
    End Property

    Public Property Gender() As GenderTypeEnum
        Get
            Return Me.genderField
        End Get
        Set
            Me.genderField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property GenderSpecified() As Boolean
        Get
            Return Me.genderFieldSpecified
        End Get
        Set
            Me.genderFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' DataType date writes only the calendar part as xs:date. A value at 15:30 on some day is sent
    ''' as that day alone, and reading it back gives midnight.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BirthDate() As Date
        Get
            Return Me.birthDateField
        End Get
        Set
            Me.birthDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BirthDateSpecified() As Boolean
        Get
            Return Me.birthDateFieldSpecified
        End Get
        Set
            Me.birthDateFieldSpecified = value
        End Set
    End Property

    Public Property Nationality() As CountryCodeEnum
        Get
            Return Me.nationalityField
        End Get
        Set
            Me.nationalityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NationalitySpecified() As Boolean
        Get
            Return Me.nationalityFieldSpecified
        End Get
        Set
            Me.nationalityFieldSpecified = value
        End Set
    End Property

    Public Property Language() As LanguageCodeEnum
        Get
            Return Me.languageField
        End Get
        Set
            Me.languageField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property LanguageSpecified() As Boolean
        Get
            Return Me.languageFieldSpecified
        End Get
        Set
            Me.languageFieldSpecified = value
        End Set
    End Property

    Public Property Photo() As Image
        Get
            Return Me.photoField
        End Get
        Set
            Me.photoField = value
        End Set
    End Property

    Public Property AcceptsMailing() As Boolean
        Get
            Return Me.acceptsMailingField
        End Get
        Set
            Me.acceptsMailingField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AcceptsMailingSpecified() As Boolean
        Get
            Return Me.acceptsMailingFieldSpecified
        End Get
        Set
            Me.acceptsMailingFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Items are written in the common namespace rather than the contact namespace. With
    ''' IsNullable:=False the serializer skips Nothing entries instead of writing nil elements, so
    ''' gaps in the array vanish from the output.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)>  _
    Public Property PrimaryIdentifications() As Identification()
        Get
            Return Me.primaryIdentificationsField
        End Get
        Set
            Me.primaryIdentificationsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)>  _
    Public Property SecondaryIdentifications() As Identification()
        Get
            Return Me.secondaryIdentificationsField
        End Get
        Set
            Me.secondaryIdentificationsField = value
        End Set
    End Property
End Class
