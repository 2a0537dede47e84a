' Identifies an order item, with its cancellation order references, reservation number, quantity,
' cancellation price, seller and cancellation date, in the contractor messages namespace. None of
' its members has a Specified flag. Quantity and CancellationDate are therefore always written,
' while the strings and the Money and Seller objects are omitted when Nothing. The class only
' stores values and checks no relation between them.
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
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages")>  _
Public Class ItemIdentifier
    
    Private orderItemIDField As String
    
    Private cancelOrderItemIDField As String
    
    Private cancelOrderIDField As String
    
    Private reservationNumberField As String
    
    ''' <summary>
    ''' ULong maps to xs:unsignedLong, so negative quantities cannot be represented; 0 is written
    ''' when the value was never set.
    ''' </summary>
    Private quantityField As ULong
    
    ''' <summary>
    ''' Money and Seller are nested objects; Nothing leaves their elements out.
    ''' </summary>
    Private cancelationPriceField As Money
    
    Private sellerField As Seller
    
    ''' <summary>
    ''' Always serialized, as a full xs:dateTime with the time of day, because it has neither a
    ''' DataType nor a Specified flag. An unset value goes out as Date.MinValue.
    ''' </summary>
    Private cancellationDateField As Date
    
    ''' <summary>
    ''' Both CancelOrderItemID and this Ref variant are free strings, and no code here keeps them
    ''' consistent with each other.
    ''' </summary>
    Private cancelOrderItemIDRefField As String
    
    Public Property OrderItemID() As String
        Get
            Return Me.orderItemIDField
        End Get
        Set
            Me.orderItemIDField = value
        End Set
    End Property
    
    Public Property CancelOrderItemID() As String
        Get
            Return Me.cancelOrderItemIDField
        End Get
        Set
            Me.cancelOrderItemIDField = value
        End Set
    End Property
    
    Public Property CancelOrderID() As String
        Get
            Return Me.cancelOrderIDField
        End Get
        Set
            Me.cancelOrderIDField = value
        End Set
    End Property
    
    Public Property ReservationNumber() As String
        Get
            Return Me.reservationNumberField
        End Get
        Set
            Me.reservationNumberField = value
        End Set
    End Property
    
    Public Property Quantity() As ULong
        Get
            Return Me.quantityField
        End Get
        Set
            Me.quantityField = value
        End Set
    End Property
    
    Public Property CancelationPrice() As Money
        Get
            Return Me.cancelationPriceField
        End Get
        Set
            Me.cancelationPriceField = value
        End Set
    End Property
    
    Public Property Seller() As Seller
        Get
            Return Me.sellerField
        End Get
        Set
            Me.sellerField = value
        End Set
    End Property
    
    Public Property CancellationDate() As Date
        Get
            Return Me.cancellationDateField
        End Get
        Set
            Me.cancellationDateField = value
        End Set
    End Property
    
    Public Property CancelOrderItemIDRef() As String
        Get
            Return Me.cancelOrderItemIDRefField
        End Get
        Set
            Me.cancelOrderItemIDRefField = value
        End Set
    End Property
End Class
