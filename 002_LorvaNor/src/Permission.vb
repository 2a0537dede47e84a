' Describes one permission in the permission namespace: serial number, validity window, expiry,
' localized location texts, a validity category, a used flag, and history and value-info lists. No
' member has a Specified flag, so the three dates and IsUsed are always written, while strings and
' arrays are omitted when Nothing. Nothing here checks that ValidFrom precedes ValidTo or relates
' either to ExpiryDate.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission")>  _
Public Class Permission
    
    Private serialNumberField As String
    
    ''' <summary>
    ''' The three dates carry no DataType, so each is written as a full xs:dateTime with the time of
    ''' day. An unset date goes out as Date.MinValue.
    ''' </summary>
    Private validFromField As Date
    
    Private validToField As Date
    
    Private expiryDateField As Date
    
    Private validInLocationNameField() As LocalizedText
    
    Private validInLocationDescriptionField() As LocalizedText
    
    Private validityCategoryIdField As String
    
    ''' <summary>
    ''' Always serialized, so False is sent both for an unused permission and for one whose flag was
    ''' never set.
    ''' </summary>
    Private isUsedField As Boolean
    
    Private historyListField() As HistoryEntry
    
    Private valueInfoListField() As ValueInfo
    
    Public Property SerialNumber() As String
        Get
            Return Me.serialNumberField
        End Get
        Set
            Me.serialNumberField = value
        End Set
    End Property
    
    Public Property ValidFrom() As Date
        Get
            Return Me.validFromField
        End Get
        Set
            Me.validFromField = value
        End Set
    End Property
    
    Public Property ValidTo() As Date
        Get
            Return Me.validToField
        End Get
        Set
            Me.validToField = value
        End Set
    End Property
    
    Public Property ExpiryDate() As Date
        Get
            Return Me.expiryDateField
        End Get
        Set
            Me.expiryDateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' LocalizedText items are placed in the common namespace. ValidInLocationName and
    ''' ValidInLocationDescription are separate arrays, and no code matches their lengths or
    ''' languages.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property ValidInLocationName() As LocalizedText()
        Get
            Return Me.validInLocationNameField
        End Get
        Set
            Me.validInLocationNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property ValidInLocationDescription() As LocalizedText()
        Get
            Return Me.validInLocationDescriptionField
        End Get
        Set
            Me.validInLocationDescriptionField = value
        End Set
    End Property
    
    Public Property ValidityCategoryId() As String
        Get
            Return Me.validityCategoryIdField
        End Get
        Set
            Me.validityCategoryIdField = value
        End Set
    End Property
    
    Public Property IsUsed() As Boolean
        Get
            Return Me.isUsedField
        End Get
        Set
            Me.isUsedField = value
        End Set
    End Property
    
    ''' <summary>
    ''' HistoryEntry and ValueInfo items carry no Namespace setting, unlike the localized text
    ''' items, so they take the enclosing namespace. An empty array still produces an empty wrapper
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property HistoryList() As HistoryEntry()
        Get
            Return Me.historyListField
        End Get
        Set
            Me.historyListField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property ValueInfoList() As ValueInfo()
        Get
            Return Me.valueInfoListField
        End Get
        Set
            Me.valueInfoListField = value
        End Set
    End Property
End Class
