' Message classes that carry ticket and order items, order confirmations with per-item errors,
' cancellation identifiers, identification blocking requests, consumption records and permissions
' with their usage history. None of them holds logic: each property reads or writes one private
' backing field, and XmlSerializer maps every public property to an element of the same name in
' the namespace set by the class's XmlType attribute, so renaming a property or class changes the
' XML. Abstract bases and the ErrorInformation base register their subclasses with XmlInclude, so
' mixed instances travel with an xsi:type attribute. Optional value-type members are paired with
' an XmlIgnore'd ...Specified flag that must be True for the value to be written.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' Ticket entry holding its identifications, contact, attributes and order state history, placed in
''' the sales namespace while the items of two of its arrays take the common namespace.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class TicketItem

   ''' <summary>
   ''' Reference-type members like this one are left out of the XML when Nothing, since no
   ''' IsNullable element setting asks for a nil element.
   ''' </summary>
   Private idField As String

   Private identificationsField() As Identification

   ''' <summary>
   ''' A Boolean with no Specified companion is always serialized, so a ticket built without setting
   ''' it goes out as false.
   ''' </summary>
   Private isBookingWithoutDatacarrierField As Boolean

   Private permissionSerialNumberField As String

   Private contactField As Contact

   Private attributesField() As Attribute

   Private orderStateHistoriesField() As OrderStateHistory

   Public Property Id() As String
      Get
         Return Me.idField
      End Get
      Set(value As String)
         Me.idField = value
      End Set
   End Property

   ''' <summary>
   ''' The wrapper element stays in the class's namespace but each Identification child is written
   ''' in the common namespace; IsNullable:=False means Nothing entries in the array are skipped
   ''' rather than sent as nil elements, and a Nothing array writes no wrapper at all.
   ''' </summary>
   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property Identifications() As Identification()
      Get
         Return Me.identificationsField
      End Get
      Set(value As Identification())
         Me.identificationsField = value
      End Set
   End Property

   Public Property IsBookingWithoutDatacarrier() As Boolean
      Get
         Return Me.isBookingWithoutDatacarrierField
      End Get
      Set(value As Boolean)
         Me.isBookingWithoutDatacarrierField = value
      End Set
   End Property

   Public Property PermissionSerialNumber() As String
      Get
         Return Me.permissionSerialNumberField
      End Get
      Set(value As String)
         Me.permissionSerialNumberField = value
      End Set
   End Property

   Public Property Contact() As Contact
      Get
         Return Me.contactField
      End Get
      Set(value As Contact)
         Me.contactField = value
      End Set
   End Property

   ''' <summary>
   ''' Same namespace override as Identifications, so readers must expect the Attribute children in
   ''' the common namespace.
   ''' </summary>
   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property Attributes() As Attribute()
      Get
         Return Me.attributesField
      End Get
      Set(value As Attribute())
         Me.attributesField = value
      End Set
   End Property

   ''' <summary>
   ''' No namespace is given for these items, so they stay in the sales namespace, unlike the two
   ''' arrays above.
   ''' </summary>
   <XmlArrayItem(IsNullable:=False)> _
   Public Property OrderStateHistories() As OrderStateHistory()
      Get
         Return Me.orderStateHistoriesField
      End Get
      Set(value As OrderStateHistory())
         Me.orderStateHistoriesField = value
      End Set
   End Property
End Class

''' <summary>
''' Order item that nests further order items; the sub-items are declared as the base OrderItem, so
''' each child element is named OrderItem after that declared type.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class PackageOrderItem
   Inherits OrderItem

   Private packageOrderSubItemsField() As OrderItem

   <XmlArrayItem(IsNullable:=False)> _
   Public Property PackageOrderSubItems() As OrderItem()
      Get
         Return Me.packageOrderSubItemsField
      End Get
      Set(value As OrderItem())
         Me.packageOrderSubItemsField = value
      End Set
   End Property
End Class

''' <summary>
''' Seller and point-of-sale details attached to cancellation identifiers below.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class Seller

   Private ticketSellerIDField As String

   Private ticketSellerNameField As String

   Private pointOfSaleNameField As String

   ''' <summary>
   ''' An enum cannot be Nothing, so the companion flag below is the only way to leave this value
   ''' out of the XML.
   ''' </summary>
   Private posTypeField As PosTypeEnum

   ''' <summary>
   ''' The serializer checks this flag before writing PosType and sets it to True when it reads a
   ''' PosType element; assigning PosType alone, for example, still leaves the element absent from
   ''' the output.
   ''' </summary>
   Private posTypeFieldSpecified As Boolean

   Public Property TicketSellerID() As String
      Get
         Return Me.ticketSellerIDField
      End Get
      Set(value As String)
         Me.ticketSellerIDField = value
      End Set
   End Property

   Public Property TicketSellerName() As String
      Get
         Return Me.ticketSellerNameField
      End Get
      Set(value As String)
         Me.ticketSellerNameField = value
      End Set
   End Property

   Public Property PointOfSaleName() As String
      Get
         Return Me.pointOfSaleNameField
      End Get
      Set(value As String)
         Me.pointOfSaleNameField = value
      End Set
   End Property

   Public Property PosType() As PosTypeEnum
      Get
         Return Me.posTypeField
      End Get
      Set(value As PosTypeEnum)
         Me.posTypeField = value
      End Set
   End Property

   ''' <summary>
   ''' XmlIgnore keeps the flag out of the XML itself, while the serializer still finds it by the
   ''' PosType plus Specified naming pattern.
   ''' </summary>
   <XmlIgnore()> _
   Public Property PosTypeSpecified() As Boolean
      Get
         Return Me.posTypeFieldSpecified
      End Get
      Set(value As Boolean)
         Me.posTypeFieldSpecified = value
      End Set
   End Property
End Class

''' <summary>
''' Result of an order: one confirmation per order item, plus the order ID and a transaction contact
''' ID.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class OrderConfirmation

   Private orderItemConfirmationsField() As AbstractOrderItemConfirmation

   Private orderIDField As String

   Private transactionContactIDField As String

   ''' <summary>
   ''' Every item is written as an element named OrderItemConfirmation whatever its subclass, and
   ''' the subclass travels in xsi:type; because the declared type is abstract, an incoming item
   ''' must name TicketOrderItemConfirmation or OrderItemConfirmation there to be read back, even
   ''' though the element name matches one of them.
   ''' </summary>
   <XmlArrayItem("OrderItemConfirmation", IsNullable:=False)> _
   Public Property OrderItemConfirmations() As AbstractOrderItemConfirmation()
      Get
         Return Me.orderItemConfirmationsField
      End Get
      Set(value As AbstractOrderItemConfirmation())
         Me.orderItemConfirmationsField = value
      End Set
   End Property

   Public Property OrderID() As String
      Get
         Return Me.orderIDField
      End Get
      Set(value As String)
         Me.orderIDField = value
      End Set
   End Property

   Public Property TransactionContactID() As String
      Get
         Return Me.transactionContactIDField
      End Get
      Set(value As String)
         Me.transactionContactIDField = value
      End Set
   End Property
End Class

''' <summary>
''' Empty abstract base whose only job is to let OrderConfirmation hold both confirmation kinds in
''' one array; a new confirmation subclass needs its own XmlInclude here, or the serializer rejects
''' it at run time as an unexpected type.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 XmlInclude(GetType(TicketOrderItemConfirmation)), _
 XmlInclude(GetType(OrderItemConfirmation)), _
 DesignerCategory("code")> _
Public MustInherit Class AbstractOrderItemConfirmation
End Class

''' <summary>
''' Confirmation for a ticket order item that fans out into one TicketItemConfirmation per ticket,
''' each with its own reservation number and error, beside a ContactID kept at the order item level.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class TicketOrderItemConfirmation
   Inherits AbstractOrderItemConfirmation

   Private ticketOrderItemIDField As String

   Private contactIDField As String

   Private ticketItemConfirmationsField() As TicketItemConfirmation

   Public Property TicketOrderItemID() As String
      Get
         Return Me.ticketOrderItemIDField
      End Get
      Set(value As String)
         Me.ticketOrderItemIDField = value
      End Set
   End Property

   Public Property ContactID() As String
      Get
         Return Me.contactIDField
      End Get
      Set(value As String)
         Me.contactIDField = value
      End Set
   End Property

   ''' <summary>
   ''' Nothing entries are skipped on write, so the count of confirmations sent can be lower than
   ''' the array length.
   ''' </summary>
   <XmlArrayItem(IsNullable:=False)> _
   Public Property TicketItemConfirmations() As TicketItemConfirmation()
      Get
         Return Me.ticketItemConfirmationsField
      End Get
      Set(value As TicketItemConfirmation())
         Me.ticketItemConfirmationsField = value
      End Set
   End Property
End Class

''' <summary>
''' Per-ticket outcome; it does not derive from AbstractOrderItemConfirmation, so it only appears
''' nested inside a TicketOrderItemConfirmation.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class TicketItemConfirmation

   Private reservationNumberField As String

   Private ticketItemIDField As String

   Private contactIDField As String

   ''' <summary>
   ''' A Nothing error omits the element, so a reader sees no OrderError child rather than an empty
   ''' one.
   ''' </summary>
   Private orderErrorField As OrderError

   Public Property ReservationNumber() As String
      Get
         Return Me.reservationNumberField
      End Get
      Set(value As String)
         Me.reservationNumberField = value
      End Set
   End Property

   Public Property TicketItemID() As String
      Get
         Return Me.ticketItemIDField
      End Get
      Set(value As String)
         Me.ticketItemIDField = value
      End Set
   End Property

   Public Property ContactID() As String
      Get
         Return Me.contactIDField
      End Get
      Set(value As String)
         Me.contactIDField = value
      End Set
   End Property

   Public Property OrderError() As OrderError
      Get
         Return Me.orderErrorField
      End Get
      Set(value As OrderError)
         Me.orderErrorField = value
      End Set
   End Property
End Class

''' <summary>
''' Adds a success flag to the code and message inherited from ErrorInformation; it sits in the
''' sales namespace while its base and sibling error types use the common namespace.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class OrderError
   Inherits ErrorInformation

   ''' <summary>
   ''' Always serialized, with no Specified companion, so an OrderError built without setting it
   ''' reports false.
   ''' </summary>
   Private successfulFlagField As Boolean

   Public Property SuccessfulFlag() As Boolean
      Get
         Return Me.successfulFlagField
      End Get
      Set(value As Boolean)
         Me.successfulFlagField = value
      End Set
   End Property
End Class

''' <summary>
''' Base for the four error kinds; XmlInclude lets a member declared as ErrorInformation hold any of
''' them, written with xsi:type. Unlike the other bases here it is not abstract, so a plain
''' ErrorInformation can be sent and read as well.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 XmlInclude(GetType(IdentificationError)), _
 XmlInclude(GetType(CancelationError)), _
 XmlInclude(GetType(PermissionError)), _
 XmlInclude(GetType(OrderError)), _
 DesignerCategory("code")> _
Public Class ErrorInformation

   ''' <summary>
   ''' Always serialized; an unset code goes out as 0, and nothing here gives that value any special
   ''' meaning.
   ''' </summary>
   Private errorCodeField As Integer

   ''' <summary>
   ''' Left out of the XML when Nothing, so a reader may get a code with no message.
   ''' </summary>
   Private errorMessageField As String

   Public Property ErrorCode() As Integer
      Get
         Return Me.errorCodeField
      End Get
      Set(value As Integer)
         Me.errorCodeField = value
      End Set
   End Property

   Public Property ErrorMessage() As String
      Get
         Return Me.errorMessageField
      End Get
      Set(value As String)
         Me.errorMessageField = value
      End Set
   End Property
End Class

''' <summary>
''' Error that names the item and reservation number it refers to, beside the inherited code and
''' message.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 DesignerCategory("code")> _
Public Class CancelationError
   Inherits ErrorInformation

   Private itemIdField As String

   Private reservationNumberField As String

   Public Property ItemId() As String
      Get
         Return Me.itemIdField
      End Get
      Set(value As String)
         Me.itemIdField = value
      End Set
   End Property

   Public Property ReservationNumber() As String
      Get
         Return Me.reservationNumberField
      End Get
      Set(value As String)
         Me.reservationNumberField = value
      End Set
   End Property
End Class

''' <summary>
''' Error that names the permission by serial number, the same key used by TicketItem and
''' ConsumptionIdentifier.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 DesignerCategory("code")> _
Public Class PermissionError
   Inherits ErrorInformation

   Private permissionSerialNumberField As String

   Public Property PermissionSerialNumber() As String
      Get
         Return Me.permissionSerialNumberField
      End Get
      Set(value As String)
         Me.permissionSerialNumberField = value
      End Set
   End Property
End Class

''' <summary>
''' Error that carries the whole Identification it refers to rather than a key to it.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 DesignerCategory("code")> _
Public Class IdentificationError
   Inherits ErrorInformation

   Private identificationField As Identification

   Public Property Identification() As Identification
      Get
         Return Me.identificationField
      End Get
      Set(value As Identification)
         Me.identificationField = value
      End Set
   End Property
End Class

''' <summary>
''' Carries the same reservation, contact and error fields as TicketItemConfirmation but derives
''' from AbstractOrderItemConfirmation, so it sits directly in OrderConfirmation's array instead of
''' nesting under a TicketOrderItemConfirmation.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class OrderItemConfirmation
   Inherits AbstractOrderItemConfirmation

   Private reservationNumberField As String

   Private orderItemIDField As String

   Private contactIDField As String

   Private orderErrorField As OrderError

   Public Property ReservationNumber() As String
      Get
         Return Me.reservationNumberField
      End Get
      Set(value As String)
         Me.reservationNumberField = value
      End Set
   End Property

   Public Property OrderItemID() As String
      Get
         Return Me.orderItemIDField
      End Get
      Set(value As String)
         Me.orderItemIDField = value
      End Set
   End Property

   Public Property ContactID() As String
      Get
         Return Me.contactIDField
      End Get
      Set(value As String)
         Me.contactIDField = value
      End Set
   End Property

   Public Property OrderError() As OrderError
      Get
         Return Me.orderErrorField
      End Get
      Set(value As OrderError)
         Me.orderErrorField = value
      End Set
   End Property
End Class

''' <summary>
''' Cancellation data for one order item in the contractormessages namespace: item and cancel-order
''' identifiers, a reservation number, quantity, price, seller and a date.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages"), _
 DesignerCategory("code")> _
Public Class ItemIdentifier

   Private orderItemIDField As String

   Private cancelOrderItemIDField As String

   Private cancelOrderIDField As String

   Private reservationNumberField As String

   ''' <summary>
   ''' ULong maps to xs:unsignedLong, so negative quantities cannot be represented; with no
   ''' Specified flag the value is always written, as 0 when unset.
   ''' </summary>
   Private quantityField As ULong

   ''' <summary>
   ''' Money and Seller are reference types, so each is simply omitted when Nothing.
   ''' </summary>
   Private cancelationPriceField As Money

   Private sellerField As Seller

   ''' <summary>
   ''' No Specified flag, so the date is always sent; an unassigned Date holds Date.MinValue, and
   ''' that is what goes out.
   ''' </summary>
   Private cancellationDateField As Date

   ''' <summary>
   ''' Kept apart from CancelOrderItemID above; both are written independently and the class ties
   ''' them together in no way.
   ''' </summary>
   Private cancelOrderItemIDRefField As String

   Public Property OrderItemID() As String
      Get
         Return Me.orderItemIDField
      End Get
      Set(value As String)
         Me.orderItemIDField = value
      End Set
   End Property

   Public Property CancelOrderItemID() As String
      Get
         Return Me.cancelOrderItemIDField
      End Get
      Set(value As String)
         Me.cancelOrderItemIDField = value
      End Set
   End Property

   Public Property CancelOrderID() As String
      Get
         Return Me.cancelOrderIDField
      End Get
      Set(value As String)
         Me.cancelOrderIDField = value
      End Set
   End Property

   Public Property ReservationNumber() As String
      Get
         Return Me.reservationNumberField
      End Get
      Set(value As String)
         Me.reservationNumberField = value
      End Set
   End Property

   Public Property Quantity() As ULong
      Get
         Return Me.quantityField
      End Get
      Set(value As ULong)
         Me.quantityField = value
      End Set
   End Property

   Public Property CancelationPrice() As Money
      Get
         Return Me.cancelationPriceField
      End Get
      Set(value As Money)
         Me.cancelationPriceField = value
      End Set
   End Property

   Public Property Seller() As Seller
      Get
         Return Me.sellerField
      End Get
      Set(value As Seller)
         Me.sellerField = value
      End Set
   End Property

   Public Property CancellationDate() As Date
      Get
         Return Me.cancellationDateField
      End Get
      Set(value As Date)
         Me.cancellationDateField = value
      End Set
   End Property

   Public Property CancelOrderItemIDRef() As String
      Get
         Return Me.cancelOrderItemIDRefField
      End Get
      Set(value As String)
         Me.cancelOrderItemIDRefField = value
      End Set
   End Property
End Class

''' <summary>
''' Ticket counterpart of ItemIdentifier: one ticket order item with a list of tickets, each
''' carrying its own reservation number and cancellation date, while price and seller are given once
''' for the whole group.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages"), _
 DesignerCategory("code")> _
Public Class TicketItemIdentifier

   Private ticketOrderItemIDField As String

   Private ticketItemsField() As TicketIdentifier

   Private cancelationPriceField As Money

   Private sellerField As Seller

   Private cancelTicketOrderItemIDField As String

   Private cancelOrderIDField As String

   Public Property TicketOrderItemID() As String
      Get
         Return Me.ticketOrderItemIDField
      End Get
      Set(value As String)
         Me.ticketOrderItemIDField = value
      End Set
   End Property

   ''' <summary>
   ''' Nothing entries are skipped on write, and a Nothing array sends no TicketItems wrapper at
   ''' all.
   ''' </summary>
   <XmlArrayItem(IsNullable:=False)> _
   Public Property TicketItems() As TicketIdentifier()
      Get
         Return Me.ticketItemsField
      End Get
      Set(value As TicketIdentifier())
         Me.ticketItemsField = value
      End Set
   End Property

   Public Property CancelationPrice() As Money
      Get
         Return Me.cancelationPriceField
      End Get
      Set(value As Money)
         Me.cancelationPriceField = value
      End Set
   End Property

   Public Property Seller() As Seller
      Get
         Return Me.sellerField
      End Get
      Set(value As Seller)
         Me.sellerField = value
      End Set
   End Property

   Public Property CancelTicketOrderItemID() As String
      Get
         Return Me.cancelTicketOrderItemIDField
      End Get
      Set(value As String)
         Me.cancelTicketOrderItemIDField = value
      End Set
   End Property

   Public Property CancelOrderID() As String
      Get
         Return Me.cancelOrderIDField
      End Get
      Set(value As String)
         Me.cancelOrderIDField = value
      End Set
   End Property
End Class

''' <summary>
''' One ticket inside a TicketItemIdentifier; CancellationDate is always serialized, as
''' Date.MinValue when not set.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages"), _
 DesignerCategory("code")> _
Public Class TicketIdentifier

   Private ticketItemIDField As String

   Private reservationNumberField As String

   Private cancellationDateField As Date

   Public Property TicketItemID() As String
      Get
         Return Me.ticketItemIDField
      End Get
      Set(value As String)
         Me.ticketItemIDField = value
      End Set
   End Property

   Public Property ReservationNumber() As String
      Get
         Return Me.reservationNumberField
      End Get
      Set(value As String)
         Me.reservationNumberField = value
      End Set
   End Property

   Public Property CancellationDate() As Date
      Get
         Return Me.cancellationDateField
      End Get
      Set(value As Date)
         Me.cancellationDateField = value
      End Set
   End Property
End Class

''' <summary>
''' Request to block one identification, with a reason, a start date and four card and barrier
''' switches; every member except Identification is optional on the wire through its Specified flag.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages"), _
 DesignerCategory("code")> _
Public Class BlockIdentificationCallItem

   ''' <summary>
   ''' A reference type, so Nothing omits the element without needing a flag.
   ''' </summary>
   Private identificationField As Identification

   Private blockingReasonField As BlockingReasonEnum

   ''' <summary>
   ''' Must be True for BlockingReason to be written; the serializer also sets it to True when the
   ''' element is read.
   ''' </summary>
   Private blockingReasonFieldSpecified As Boolean

   Private blockingStartDateField As Date

   ''' <summary>
   ''' Leaving this False drops BlockingStartDate from the XML even when a date has been assigned.
   ''' </summary>
   Private blockingStartDateFieldSpecified As Boolean

   ''' <summary>
   ''' Example: to send PullCardInAtCheckIn = False explicitly, set PullCardInAtCheckInSpecified =
   ''' True as well; with the flag False the element is absent and the receiver cannot tell false
   ''' from not given.
   ''' </summary>
   Private pullCardInAtCheckInField As Boolean

   Private pullCardInAtCheckInFieldSpecified As Boolean

   Private pullCardInAtCheckOutField As Boolean

   Private pullCardInAtCheckOutFieldSpecified As Boolean

   ''' <summary>
   ''' The four switches each have their own flag, so any subset of them can be sent and the rest
   ''' left out.
   ''' </summary>
   Private closeBarrierAtCheckInField As Boolean

   Private closeBarrierAtCheckInFieldSpecified As Boolean

   Private closeBarrierAtCheckOutField As Boolean

   Private closeBarrierAtCheckOutFieldSpecified As Boolean

   Public Property Identification() As Identification
      Get
         Return Me.identificationField
      End Get
      Set(value As Identification)
         Me.identificationField = value
      End Set
   End Property

   Public Property BlockingReason() As BlockingReasonEnum
      Get
         Return Me.blockingReasonField
      End Get
      Set(value As BlockingReasonEnum)
         Me.blockingReasonField = value
      End Set
   End Property

   ''' <summary>
   ''' XmlIgnore keeps each ...Specified flag out of the XML; the serializer only uses it to decide
   ''' whether the matching value is written.
   ''' </summary>
   <XmlIgnore()> _
   Public Property BlockingReasonSpecified() As Boolean
      Get
         Return Me.blockingReasonFieldSpecified
      End Get
      Set(value As Boolean)
         Me.blockingReasonFieldSpecified = value
      End Set
   End Property

   Public Property BlockingStartDate() As Date
      Get
         Return Me.blockingStartDateField
      End Get
      Set(value As Date)
         Me.blockingStartDateField = value
      End Set
   End Property

   <XmlIgnore()> _
   Public Property BlockingStartDateSpecified() As Boolean
      Get
         Return Me.blockingStartDateFieldSpecified
      End Get
      Set(value As Boolean)
         Me.blockingStartDateFieldSpecified = value
      End Set
   End Property

   Public Property PullCardInAtCheckIn() As Boolean
      Get
         Return Me.pullCardInAtCheckInField
      End Get
      Set(value As Boolean)
         Me.pullCardInAtCheckInField = value
      End Set
   End Property

   <XmlIgnore()> _
   Public Property PullCardInAtCheckInSpecified() As Boolean
      Get
         Return Me.pullCardInAtCheckInFieldSpecified
      End Get
      Set(value As Boolean)
         Me.pullCardInAtCheckInFieldSpecified = value
      End Set
   End Property

   Public Property PullCardInAtCheckOut() As Boolean
      Get
         Return Me.pullCardInAtCheckOutField
      End Get
      Set(value As Boolean)
         Me.pullCardInAtCheckOutField = value
      End Set
   End Property

   <XmlIgnore()> _
   Public Property PullCardInAtCheckOutSpecified() As Boolean
      Get
         Return Me.pullCardInAtCheckOutFieldSpecified
      End Get
      Set(value As Boolean)
         Me.pullCardInAtCheckOutFieldSpecified = value
      End Set
   End Property

   Public Property CloseBarrierAtCheckIn() As Boolean
      Get
         Return Me.closeBarrierAtCheckInField
      End Get
      Set(value As Boolean)
         Me.closeBarrierAtCheckInField = value
      End Set
   End Property

   <XmlIgnore()> _
   Public Property CloseBarrierAtCheckInSpecified() As Boolean
      Get
         Return Me.closeBarrierAtCheckInFieldSpecified
      End Get
      Set(value As Boolean)
         Me.closeBarrierAtCheckInFieldSpecified = value
      End Set
   End Property

   Public Property CloseBarrierAtCheckOut() As Boolean
      Get
         Return Me.closeBarrierAtCheckOutField
      End Get
      Set(value As Boolean)
         Me.closeBarrierAtCheckOutField = value
      End Set
   End Property

   <XmlIgnore()> _
   Public Property CloseBarrierAtCheckOutSpecified() As Boolean
      Get
         Return Me.closeBarrierAtCheckOutFieldSpecified
      End Get
      Set(value As Boolean)
         Me.closeBarrierAtCheckOutFieldSpecified = value
      End Set
   End Property
End Class

''' <summary>
''' Identifies a consumption by ticket item, reservation and permission serial number; these names
''' spell Id where other classes use ID, and since element names are matched case-sensitively the
''' spelling must stay as is to match the XML.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class ConsumptionIdentifier

   Private ticketItemIdField As String

   Private reservationIdField As String

   Private permissionSerialNumberField As String

   Public Property TicketItemId() As String
      Get
         Return Me.ticketItemIdField
      End Get
      Set(value As String)
         Me.ticketItemIdField = value
      End Set
   End Property

   Public Property ReservationId() As String
      Get
         Return Me.reservationIdField
      End Get
      Set(value As String)
         Me.reservationIdField = value
      End Set
   End Property

   Public Property PermissionSerialNumber() As String
      Get
         Return Me.permissionSerialNumberField
      End Get
      Set(value As String)
         Me.permissionSerialNumberField = value
      End Set
   End Property
End Class

''' <summary>
''' Pairs a ticket item and reservation with a PermissionStatusEnum value that has no Specified
''' companion and is therefore always serialized, as the enum's default when unset.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales"), _
 DesignerCategory("code")> _
Public Class ConsumptionItem

   Private ticketItemIdField As String

   Private reservationIdField As String

   Private permissionField As PermissionStatusEnum

   Public Property TicketItemId() As String
      Get
         Return Me.ticketItemIdField
      End Get
      Set(value As String)
         Me.ticketItemIdField = value
      End Set
   End Property

   Public Property ReservationId() As String
      Get
         Return Me.reservationIdField
      End Get
      Set(value As String)
         Me.reservationIdField = value
      End Set
   End Property

   Public Property Permission() As PermissionStatusEnum
      Get
         Return Me.permissionField
      End Get
      Set(value As PermissionStatusEnum)
         Me.permissionField = value
      End Set
   End Property
End Class

''' <summary>
''' The only class here in the contractor namespace; it pairs an access location ID with an online
''' flag that is always written.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor"), _
 DesignerCategory("code")> _
Public Class AccessLocationItem

   ''' <summary>
   ''' The element name comes from this property name exactly as spelled, so a change to it changes
   ''' the XML contract.
   ''' </summary>
   Private accessLoccationIdField As String

   Private systemOnlineFlagField As Boolean

   Public Property AccessLoccationId() As String
      Get
         Return Me.accessLoccationIdField
      End Get
      Set(value As String)
         Me.accessLoccationIdField = value
      End Set
   End Property

   Public Property SystemOnlineFlag() As Boolean
      Get
         Return Me.systemOnlineFlagField
      End Get
      Set(value As Boolean)
         Me.systemOnlineFlagField = value
      End Set
   End Property
End Class

''' <summary>
''' A permission in the permission namespace: serial number, validity window, expiry, localized
''' location texts, a used flag, usage history and value balances.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission"), _
 DesignerCategory("code")> _
Public Class Permission

   Private serialNumberField As String

   ''' <summary>
   ''' ValidFrom, ValidTo and ExpiryDate have no Specified flags, so all three are always written,
   ''' as Date.MinValue when unset; the class enforces no order between them.
   ''' </summary>
   Private validFromField As Date

   Private validToField As Date

   Private expiryDateField As Date

   ''' <summary>
   ''' Localized texts are arrays whose children use the common namespace, like the location texts
   ''' in AccessHistoryEntry and ValueInfo.
   ''' </summary>
   Private validInLocationNameField() As LocalizedText

   Private validInLocationDescriptionField() As LocalizedText

   Private validityCategoryIdField As String

   ''' <summary>
   ''' Always written, as false when unset.
   ''' </summary>
   Private isUsedField As Boolean

   Private historyListField() As HistoryEntry

   Private valueInfoListField() As ValueInfo

   Public Property SerialNumber() As String
      Get
         Return Me.serialNumberField
      End Get
      Set(value As String)
         Me.serialNumberField = value
      End Set
   End Property

   Public Property ValidFrom() As Date
      Get
         Return Me.validFromField
      End Get
      Set(value As Date)
         Me.validFromField = value
      End Set
   End Property

   Public Property ValidTo() As Date
      Get
         Return Me.validToField
      End Get
      Set(value As Date)
         Me.validToField = value
      End Set
   End Property

   Public Property ExpiryDate() As Date
      Get
         Return Me.expiryDateField
      End Get
      Set(value As Date)
         Me.expiryDateField = value
      End Set
   End Property

   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property ValidInLocationName() As LocalizedText()
      Get
         Return Me.validInLocationNameField
      End Get
      Set(value As LocalizedText())
         Me.validInLocationNameField = value
      End Set
   End Property

   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property ValidInLocationDescription() As LocalizedText()
      Get
         Return Me.validInLocationDescriptionField
      End Get
      Set(value As LocalizedText())
         Me.validInLocationDescriptionField = value
      End Set
   End Property

   Public Property ValidityCategoryId() As String
      Get
         Return Me.validityCategoryIdField
      End Get
      Set(value As String)
         Me.validityCategoryIdField = value
      End Set
   End Property

   Public Property IsUsed() As Boolean
      Get
         Return Me.isUsedField
      End Get
      Set(value As Boolean)
         Me.isUsedField = value
      End Set
   End Property

   ''' <summary>
   ''' The declared item type is abstract, so every entry must be a SalesHistoryEntry or
   ''' AccessHistoryEntry; each child element is named HistoryEntry and carries its concrete type in
   ''' xsi:type.
   ''' </summary>
   <XmlArrayItem(IsNullable:=False)> _
   Public Property HistoryList() As HistoryEntry()
      Get
         Return Me.historyListField
      End Get
      Set(value As HistoryEntry())
         Me.historyListField = value
      End Set
   End Property

   <XmlArrayItem(IsNullable:=False)> _
   Public Property ValueInfoList() As ValueInfo()
      Get
         Return Me.valueInfoListField
      End Get
      Set(value As ValueInfo())
         Me.valueInfoListField = value
      End Set
   End Property
End Class

''' <summary>
''' Abstract base holding an ID, a usage time and a usage kind; XmlInclude registers its two
''' subclasses so HistoryList can mix them.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission"), _
 XmlInclude(GetType(SalesHistoryEntry)), _
 XmlInclude(GetType(AccessHistoryEntry)), _
 DesignerCategory("code")> _
Public MustInherit Class HistoryEntry

   Private idField As String

   ''' <summary>
   ''' Always serialized, with Date.MinValue going out when unset.
   ''' </summary>
   Private usageTimeField As Date

   ''' <summary>
   ''' The enum has no Specified flag, so it is always written, as its default value when unset.
   ''' </summary>
   Private usageField As UsageEnum

   Public Property Id() As String
      Get
         Return Me.idField
      End Get
      Set(value As String)
         Me.idField = value
      End Set
   End Property

   Public Property UsageTime() As Date
      Get
         Return Me.usageTimeField
      End Get
      Set(value As Date)
         Me.usageTimeField = value
      End Set
   End Property

   Public Property Usage() As UsageEnum
      Get
         Return Me.usageField
      End Get
      Set(value As UsageEnum)
         Me.usageField = value
      End Set
   End Property
End Class

''' <summary>
''' Adds no members; it exists so a sales entry is told apart from an access entry purely by its
''' xsi:type.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission"), _
 DesignerCategory("code")> _
Public Class SalesHistoryEntry
   Inherits HistoryEntry

End Class

''' <summary>
''' Access event entry with release and passage counters, the locations left and entered, and
''' changed points.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission"), _
 DesignerCategory("code")> _
Public Class AccessHistoryEntry
   Inherits HistoryEntry

   ''' <summary>
   ''' Written only when ReleaseCounterSpecified is True; like ChangedPoints it is optional, while
   ''' PassageCounter has no flag.
   ''' </summary>
   Private releaseCounterField As ULong

   Private releaseCounterFieldSpecified As Boolean

   ''' <summary>
   ''' Always written, as 0 when unset, since it has no Specified companion.
   ''' </summary>
   Private passageCounterField As ULong

   Private leftLocationNameField() As LocalizedText

   Private leftLocationDescriptionField() As LocalizedText

   Private enteredLocationNameField() As LocalizedText

   Private enteredLocationDescriptionField() As LocalizedText

   ''' <summary>
   ''' Written only when ChangedPointsSpecified is True; the serializer sets that flag when it reads
   ''' a ChangedPoints element.
   ''' </summary>
   Private changedPointsField As ULong

   Private changedPointsFieldSpecified As Boolean

   Public Property ReleaseCounter() As ULong
      Get
         Return Me.releaseCounterField
      End Get
      Set(value As ULong)
         Me.releaseCounterField = value
      End Set
   End Property

   <XmlIgnore()> _
   Public Property ReleaseCounterSpecified() As Boolean
      Get
         Return Me.releaseCounterFieldSpecified
      End Get
      Set(value As Boolean)
         Me.releaseCounterFieldSpecified = value
      End Set
   End Property

   Public Property PassageCounter() As ULong
      Get
         Return Me.passageCounterField
      End Get
      Set(value As ULong)
         Me.passageCounterField = value
      End Set
   End Property

   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property LeftLocationName() As LocalizedText()
      Get
         Return Me.leftLocationNameField
      End Get
      Set(value As LocalizedText())
         Me.leftLocationNameField = value
      End Set
   End Property

   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property LeftLocationDescription() As LocalizedText()
      Get
         Return Me.leftLocationDescriptionField
      End Get
      Set(value As LocalizedText())
         Me.leftLocationDescriptionField = value
      End Set
   End Property

   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property EnteredLocationName() As LocalizedText()
      Get
         Return Me.enteredLocationNameField
      End Get
      Set(value As LocalizedText())
         Me.enteredLocationNameField = value
      End Set
   End Property

   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property EnteredLocationDescription() As LocalizedText()
      Get
         Return Me.enteredLocationDescriptionField
      End Get
      Set(value As LocalizedText())
         Me.enteredLocationDescriptionField = value
      End Set
   End Property

   Public Property ChangedPoints() As ULong
      Get
         Return Me.changedPointsField
      End Get
      Set(value As ULong)
         Me.changedPointsField = value
      End Set
   End Property

   <XmlIgnore()> _
   Public Property ChangedPointsSpecified() As Boolean
      Get
         Return Me.changedPointsFieldSpecified
      End Get
      Set(value As Boolean)
         Me.changedPointsFieldSpecified = value
      End Set
   End Property
End Class

''' <summary>
''' Value balance for one location, given as defined, consumed and remaining Value objects; each is
''' omitted when Nothing, and nothing here computes one from the others.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 GeneratedCode("xsd", "4.0.30319.1"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission"), _
 DesignerCategory("code")> _
Public Class ValueInfo

   Private locationNameField() As LocalizedText

   Private definedValueField As Value

   Private consumedValueField As Value

   Private remainingValueField As Value

   <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
   Public Property LocationName() As LocalizedText()
      Get
         Return Me.locationNameField
      End Get
      Set(value As LocalizedText())
         Me.locationNameField = value
      End Set
   End Property

   Public Property DefinedValue() As Value
      Get
         Return Me.definedValueField
      End Get
      Set(value As Value)
         Me.definedValueField = value
      End Set
   End Property

   Public Property ConsumedValue() As Value
      Get
         Return Me.consumedValueField
      End Get
      Set(value As Value)
         Me.consumedValueField = value
      End Set
   End Property

   Public Property RemainingValue() As Value
      Get
         Return Me.remainingValueField
      End Get
      Set(value As Value)
         Me.remainingValueField = value
      End Set
   End Property
End Class
