' Describes a private-person contact, adding name parts, demographic data, a photo, a mailing flag
' and two identification lists to the members inherited from Contact. Every property is a direct
' field store with no cross-checks, so pairing a set value with its Specified flag is up to the
' caller. The five value-typed optional fields each pair with an XmlIgnore'd Specified flag that
' decides whether XmlSerializer writes them. Strings, the photo and the arrays are simply left out
' when Nothing.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' Contact's XmlInclude list names this type, so it can fill any Contact-typed slot, such as
''' TicketItem.Contact, and is marked with xsi:type on the wire.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class B2CContact
    Inherits Contact
    
    Private titleField As String
    
    Private firstNameField As String
    
    Private additionalFirstNameField As String
    
    Private lastNameField As String
    
    Private additionalLastNameField As String
    
    Private middleNameField As String
    
    ''' <summary>
    ''' Holds the enum's zero value until assigned, and is only emitted when genderFieldSpecified is
    ''' True.
    ''' </summary>
    Private genderField As GenderTypeEnum
    
    Private genderFieldSpecified As Boolean
    
    ''' <summary>
    ''' Date is a value type, so an unset birth date is Date.MinValue rather than Nothing;
    ''' birthDateFieldSpecified is what marks it as absent.
    ''' </summary>
    Private birthDateField As Date
    
    Private birthDateFieldSpecified As Boolean
    
    Private nationalityField As CountryCodeEnum
    
    Private nationalityFieldSpecified As Boolean
    
    Private languageField As LanguageCodeEnum
    
    Private languageFieldSpecified As Boolean
    
    ''' <summary>
    ''' Reference to an Image object; when left Nothing, no photo element is written.
    ''' </summary>
    Private photoField As Image
    
    ''' <summary>
    ''' With acceptsMailingFieldSpecified False the element is omitted entirely, so a False value is
    ''' only sent when that flag is True.
    ''' </summary>
    Private acceptsMailingField As Boolean
    
    Private acceptsMailingFieldSpecified As Boolean
    
    ''' <summary>
    ''' Both identification arrays may be Nothing, which writes no wrapper element, or empty, which
    ''' writes an empty wrapper. The two lists are stored separately and never merged here.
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
    
    ''' <summary>
    ''' The caller must set this to True after assigning Gender, otherwise XmlSerializer skips the
    ''' Gender element. On deserialization it becomes True only when the element was present.
    ''' </summary>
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
    ''' DataType date writes only the year, month and day in xs:date form, so any time-of-day part
    ''' is lost after a round trip.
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
    
    ''' <summary>
    ''' Companion of BirthDate. False means the element is omitted, which is how an unknown birth
    ''' date is expressed.
    ''' </summary>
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
    ''' Each Identification item is written in the common namespace while the wrapper element stays
    ''' in the contact namespace. Items are declared non-nillable, so no xsi:nil entries are
    ''' emitted.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property PrimaryIdentifications() As Identification()
        Get
            Return Me.primaryIdentificationsField
        End Get
        Set
            Me.primaryIdentificationsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Same serialization rules as PrimaryIdentifications, applied to the secondary list.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property SecondaryIdentifications() As Identification()
        Get
            Return Me.secondaryIdentificationsField
        End Get
        Set
            Me.secondaryIdentificationsField = value
        End Set
    End Property
End Class
