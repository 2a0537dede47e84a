' Defines the abstract, memberless base for per-item order confirmations together with its
' ticket-specific subtype. AbstractOrderItemConfirmation lets
' OrderConfirmation.OrderItemConfirmations hold both TicketOrderItemConfirmation and
' OrderItemConfirmation. Its XmlInclude list makes both serializable through the base type.
' TicketOrderItemConfirmation groups a ticket order item's ID and contact ID with an array of
' TicketItemConfirmation objects.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' Any new subtype needs an XmlInclude entry here, otherwise XmlSerializer rejects it when it meets
''' one inside OrderItemConfirmations.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TicketOrderItemConfirmation)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(OrderItemConfirmation))>  _
Public MustInherit Class AbstractOrderItemConfirmation
End Class

''' <summary>
''' Listed in the base class's XmlInclude, so it appears in OrderItemConfirmations as an
''' OrderItemConfirmation element tagged with xsi:type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class TicketOrderItemConfirmation
    Inherits AbstractOrderItemConfirmation
    
    Private ticketOrderItemIDField As String
    
    Private contactIDField As String
    
    Private ticketItemConfirmationsField() As TicketItemConfirmation
    
    Public Property TicketOrderItemID() As String
        Get
            Return Me.ticketOrderItemIDField
        End Get
        Set
            Me.ticketOrderItemIDField = value
        End Set
    End Property
    
    Public Property ContactID() As String
        Get
            Return Me.contactIDField
        End Get
        Set
            Me.contactIDField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nothing omits the wrapper and an empty array writes it empty. Null entries are not written
    ''' as nil items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property TicketItemConfirmations() As TicketItemConfirmation()
        Get
            Return Me.ticketItemConfirmationsField
        End Get
        Set
            Me.ticketItemConfirmationsField = value
        End Set
    End Property
End Class
