' Describes the result of an order in the sales namespace. It holds an order ID, a transaction
' contact ID, and an array of per-item confirmations typed as the abstract
' AbstractOrderItemConfirmation.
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
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class OrderConfirmation
    
    Private orderItemConfirmationsField() As AbstractOrderItemConfirmation
    
    Private orderIDField As String
    
    Private transactionContactIDField As String
    
    ''' <summary>
    ''' Every entry is written as an OrderItemConfirmation element regardless of its runtime type.
    ''' The concrete class, TicketOrderItemConfirmation or OrderItemConfirmation, is marked by
    ''' xsi:type through the base class's XmlInclude list.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("OrderItemConfirmation", IsNullable:=false)>  _
    Public Property OrderItemConfirmations() As AbstractOrderItemConfirmation()
        Get
            Return Me.orderItemConfirmationsField
        End Get
        Set
            Me.orderItemConfirmationsField = value
        End Set
    End Property
    
    Public Property OrderID() As String
        Get
            Return Me.orderIDField
        End Get
        Set
            Me.orderIDField = value
        End Set
    End Property
    
    Public Property TransactionContactID() As String
        Get
            Return Me.transactionContactIDField
        End Get
        Set
            Me.transactionContactIDField = value
        End Set
    End Property
End Class
