' Base type for every kind of contact, holding identifiers, communication data, addresses,
' key/value attributes and the nested customer, termination and blocking records. The class is
' MustInherit, so an instance is always a subclass. The XmlInclude list names B2BContact,
' GroupContact and B2CContact so XmlSerializer, given only the Contact type, recognizes them and
' marks each element with xsi:type. Order and OrderItem refer to contacts through this base type,
' so a subclass missing from that list fails to serialize there.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(B2BContact)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(GroupContact)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(B2CContact)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public MustInherit Class Contact

    ''' <summary>
    ''' Id and externalContactId are independent strings, and nothing here checks that either one is
    ''' set or unique.
    ''' </summary>
    Private idField As String

    Private externalContactIdField As String

    Private abbreviationField As String

    Private salutationField As String

    Private phoneField As String

    Private mobilePhoneField As String

    Private faxField As String

    Private emailField As String

    Private webSiteField As String

    Private addressesField() As Address

    Private attributesField() As ContactAttribute

    Private customerInfoField As CustomerInfo

    Private terminationInfoField As TerminationInfo

    Private deletedField As Boolean

    Private deletedFieldSpecified As Boolean

    Private blockingInfoField As BlockingInfo

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property

    ''' <summary>
    ''' The property name begins in lower case and XmlSerializer uses it verbatim, so the element is
    ''' externalContactId; renaming the property changes the XML contract.
    ''' </summary>
    Public Property externalContactId() As String
        Get
            Return Me.externalContactIdField
        End Get
        Set
            Me.externalContactIdField = value
        End Set
    End Property

    Public Property Abbreviation() As String
        Get
            Return Me.abbreviationField
        End Get
        Set
            Me.abbreviationField = value
        End Set
    End Property

    Public Property Salutation() As String
        Get
            Return Me.salutationField
        End Get
        Set
            Me.salutationField = value
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return Me.phoneField
        End Get
        Set
            Me.phoneField = value
        End Set
    End Property

    Public Property MobilePhone() As String
        Get
            Return Me.mobilePhoneField
        End Get
        Set
            Me.mobilePhoneField = value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return Me.faxField
        End Get
        Set
            Me.faxField = value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return Me.emailField
        End Get
        Set
            Me.emailField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType anyURI only sets the schema type. The string is stored and written as given, with
    ''' no URI parsing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="anyURI")>  _
    Public Property WebSite() As String
        Get
            Return Me.webSiteField
        End Get
        Set
            Me.webSiteField = value
        End Set
    End Property

    ''' <summary>
    ''' Because IsNullable is False, Nothing entries in Addresses are skipped on output instead of
    ''' being written as nil elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)>  _
    Public Property Addresses() As Address()
        Get
            Return Me.addressesField
        End Get
        Set
            Me.addressesField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)>  _
    Public Property Attributes() As ContactAttribute()
        Get
            Return Me.attributesField
        End Get
        Set
            Me.attributesField = value
        End Set
    End Property

    ''' <summary>
    ''' CustomerInfo, TerminationInfo and BlockingInfo are optional sub-records. Each is omitted
    ''' from the XML while Nothing, and the serializer creates one only when its element is present.
    ''' </summary>
    Public Property CustomerInfo() As CustomerInfo
        Get
            Return Me.customerInfoField
        End Get
        Set
            Me.customerInfoField = value
        End Set
    End Property

    Public Property TerminationInfo() As TerminationInfo
        Get
            Return Me.terminationInfoField
        End Get
        Set
            Me.terminationInfoField = value
        End Set
    End Property

    ''' <summary>
    ''' Deleted is written only when DeletedSpecified is True, so a contact can be sent without any
    ''' deletion state at all.
    ''' </summary>
    Public Property Deleted() As Boolean
        Get
            Return Me.deletedField
        End Get
        Set
            Me.deletedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DeletedSpecified() As Boolean
        Get
            Return Me.deletedFieldSpecified
        End Get
        Set
            Me.deletedFieldSpecified = value
        End Set
    End Property

    Public Property BlockingInfo() As BlockingInfo
        Get
            Return Me.blockingInfoField
        End Get
        Set
            Me.blockingInfoField = value
        End Set
    End Property
End Class
