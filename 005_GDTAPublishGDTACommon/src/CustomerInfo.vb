' Customer-specific data of a contact: tax, passport and contract numbers, a contract start, a
' remark and a deposit amount. The strings are omitted while Nothing. The contract start and the
' deposit are value types, so they rely on Specified flags to be optional.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class CustomerInfo

    Private taxNoField As String

    Private passportNoField As String

    Private contractNoField As String

    Private contractFromField As Date

    Private contractFromFieldSpecified As Boolean

    Private remarkField As String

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
    ''' Only the date part of ContractFrom is serialized, so any time of day is lost on a round
    ''' trip. It is written only when ContractFromSpecified is True.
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

    ''' <summary>
    ''' Deposit is a Decimal, so an amount such as 12.50 stays exact instead of becoming a binary
    ''' fraction. It is serialized as xs:decimal only when DepositSpecified is True.
    ''' </summary>
    Public Property Deposit() As Decimal
        Get
            Return Me.depositField
        End Get
        Set
            Me.depositField = value
        End Set
    End Property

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
