' Holds contract and tax details for a contact, nested inside Contact as CustomerInfo. Strings
' pass straight through and vanish from the XML when Nothing. ContractFrom and Deposit, being
' value types, are written only when their Specified flags are True.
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
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class CustomerInfo
    
    ''' <summary>
    ''' Tax, passport and contract numbers are kept as strings, so leading zeros and letters are
    ''' preserved and no format is checked.
    ''' </summary>
    Private taxNoField As String
    
    Private passportNoField As String
    
    Private contractNoField As String
    
    Private contractFromField As Date
    
    Private contractFromFieldSpecified As Boolean
    
    Private remarkField As String
    
    ''' <summary>
    ''' Decimal avoids binary rounding of the amount. Its default 0 is only sent when
    ''' DepositSpecified is True, so an omitted deposit and a zero deposit stay distinguishable.
    ''' </summary>
    Private depositField As Decimal
    
    Private depositFieldSpecified As Boolean
    
    Public Property TaxNo() As String
        Get
            Return Me.taxNoField
        End Get
        Set
            Me.taxNoField = value
        End Set
    End Property
    
    Public Property PassportNo() As String
        Get
            Return Me.passportNoField
        End Get
        Set
            Me.passportNoField = value
        End Set
    End Property
    
    Public Property ContractNo() As String
        Get
            Return Me.contractNoField
        End Get
        Set
            Me.contractNoField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Date-only on the wire, so the time portion is dropped. Without ContractFromSpecified the
    ''' element is not written at all.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property ContractFrom() As Date
        Get
            Return Me.contractFromField
        End Get
        Set
            Me.contractFromField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ContractFromSpecified() As Boolean
        Get
            Return Me.contractFromFieldSpecified
        End Get
        Set
            Me.contractFromFieldSpecified = value
        End Set
    End Property
    
    Public Property Remark() As String
        Get
            Return Me.remarkField
        End Get
        Set
            Me.remarkField = value
        End Set
    End Property
    
    Public Property Deposit() As Decimal
        Get
            Return Me.depositField
        End Get
        Set
            Me.depositField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Set to True automatically on deserialization when a Deposit element was read; callers
    ''' building output must set it themselves.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DepositSpecified() As Boolean
        Get
            Return Me.depositFieldSpecified
        End Get
        Set
            Me.depositFieldSpecified = value
        End Set
    End Property
End Class
