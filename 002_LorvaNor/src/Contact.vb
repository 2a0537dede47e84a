' Defines the abstract base shared by all contact kinds, plus the small BlockingInfo record it
' refers to. Contact gathers the members common to every contact: identifiers, communication data,
' arrays of Address and ContactAttribute, and nested CustomerInfo, TerminationInfo and
' BlockingInfo objects. Because it is MustInherit, instances must be of a derived class. The three
' types in its XmlInclude list are the ones XmlSerializer can write and read through a Contact
' reference using xsi:type. Its members are written before those of any subclass.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' All three derived types must stay listed here. Dropping one makes XmlSerializer fail when it
''' meets that type through a Contact-typed member.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(B2BContact)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(B2CContact)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(GroupContact))>  _
Public MustInherit Class Contact
    
    ''' <summary>
    ''' Plain string, so no format or uniqueness is enforced here.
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
    ''' The lower-case property name is also the XML element name. Renaming or recasing it changes
    ''' the element written and the one expected on input.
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
    ''' Marked as xs:anyURI for the schema, but the value remains an ordinary string with no
    ''' validation in this class.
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
    ''' Nothing means no Addresses wrapper is written; each non-Nothing entry becomes one Address
    ''' element. The array is stored by reference, so later changes to the caller's array show up
    ''' here.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property Addresses() As Address()
        Get
            Return Me.addressesField
        End Get
        Set
            Me.addressesField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Key/value pairs with no uniqueness check, so duplicate keys are kept as separate elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property Attributes() As ContactAttribute()
        Get
            Return Me.attributesField
        End Get
        Set
            Me.attributesField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nested objects are emitted only when set; Nothing omits the whole CustomerInfo element.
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
    ''' Deleted is emitted only when DeletedSpecified is True, so a False value is either omitted or
    ''' sent explicitly depending on that flag.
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

''' <summary>
''' A dated reason attached to a Contact through its BlockingInfo property. The date is always
''' written because it has no Specified flag, while Reason is left out when Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class BlockingInfo
    
    Private dateField As Date
    
    Private reasonField As String
    
    ''' <summary>
    ''' Bracketed because Date is a Visual Basic keyword. The element name is still Date, and only
    ''' the day part survives serialization.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set
            Me.dateField = value
        End Set
    End Property
    
    Public Property Reason() As String
        Get
            Return Me.reasonField
        End Get
        Set
            Me.reasonField = value
        End Set
    End Property
End Class
