' Confirms one ticket within a ticket order item, pairing its ticket item ID with a reservation
' number, a contact ID and an optional OrderError. TicketOrderItemConfirmation holds these in its
' TicketItemConfirmations array.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' Has no base class, so it is not one of the AbstractOrderItemConfirmation types and cannot be
''' placed directly in OrderConfirmation.OrderItemConfirmations.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class TicketItemConfirmation
    
    Private reservationNumberField As String
    
    Private ticketItemIDField As String
    
    Private contactIDField As String
    
    ''' <summary>
    ''' Nothing leaves the error element out, and the class does not tie an error to missing IDs.
    ''' </summary>
    Private orderErrorField As OrderError
    
    Public Property ReservationNumber() As String
        Get
            Return Me.reservationNumberField
        End Get
        Set
            Me.reservationNumberField = value
        End Set
    End Property
    
    Public Property TicketItemID() As String
        Get
            Return Me.ticketItemIDField
        End Get
        Set
            Me.ticketItemIDField = value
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
    
    Public Property OrderError() As OrderError
        Get
            Return Me.orderErrorField
        End Get
        Set
            Me.orderErrorField = value
        End Set
    End Property
End Class
