' A sales order in the sales namespace, holding identifiers, confirmation numbers, the date, the
' ordering contact, a tree of order items, attributes, and an optional delivery mode and sort
' order. OrderInformation pairs an Order with a Seller. Each OrderItem may nest further items, so
' an order serializes as a hierarchy whose depth the data decides. Delivery mode and sort order
' are optional through Specified flags, while the string and object members are optional simply by
' being Nothing.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class Order

    Private idField As String

    Private dateField As Date

    Private contactField As Contact

    Private paymentTransactionCodeField As String

    Private voucherNumberField As String

    Private confirmationNumberField As String

    Private orderItemsField() As OrderItem

    Private attributesField As Attribute()

    Private deliveryModeField As DeliveryModeEnum

    Private deliveryModeFieldSpecified As Boolean

    Private sortOrderField As Short

    Private sortOrderFieldSpecified As Boolean

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the date-only members elsewhere, this Date has no DataType, so it is serialized as a
    ''' full xs:dateTime including the time. Depending on DateTime.Kind, it also carries a time-zone
    ''' marker. The bracketed name keeps the element called Date.
    ''' </summary>
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set
            Me.dateField = value
        End Set
    End Property

    ''' <summary>
    ''' Contact is typed as the abstract base, so the serializer writes the concrete contact with an
    ''' xsi:type attribute. This contact is separate from any contact set on individual OrderItems.
    ''' </summary>
    Public Property Contact() As Contact
        Get
            Return Me.contactField
        End Get
        Set
            Me.contactField = value
        End Set
    End Property

    Public Property PaymentTransactionCode() As String
        Get
            Return Me.paymentTransactionCodeField
        End Get
        Set
            Me.paymentTransactionCodeField = value
        End Set
    End Property

    Public Property VoucherNumber() As String
        Get
            Return Me.voucherNumberField
        End Get
        Set
            Me.voucherNumberField = value
        End Set
    End Property

    Public Property ConfirmationNumber() As String
        Get
            Return Me.confirmationNumberField
        End Get
        Set
            Me.confirmationNumberField = value
        End Set
    End Property

    ''' <summary>
    ''' Only top-level items sit here, and each OrderItem can hold its own OrderItems, so code that
    ''' visits every item has to recurse.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)>  _
    Public Property OrderItems() As OrderItem()
        Get
            Return Me.orderItemsField
        End Get
        Set
            Me.orderItemsField = value
        End Set
    End Property

    ''' <summary>
    ''' Attribute items are written in the common namespace, not the sales namespace, and Nothing
    ''' entries are skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)>  _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set
            Me.attributesField = value
        End Set
    End Property

    Public Property DeliveryMode() As DeliveryModeEnum
        Get
            Return Me.deliveryModeField
        End Get
        Set
            Me.deliveryModeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DeliveryModeSpecified() As Boolean
        Get
            Return Me.deliveryModeFieldSpecified
        End Get
        Set
            Me.deliveryModeFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' SortOrder is a 16-bit Short with a range of -32768 to 32767, written only when
    ''' SortOrderSpecified is True.
    ''' </summary>
    Public Property SortOrder() As Short
        Get
            Return Me.sortOrderField
        End Get
        Set
            Me.sortOrderField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SortOrderSpecified() As Boolean
        Get
            Return Me.sortOrderFieldSpecified
        End Get
        Set
            Me.sortOrderFieldSpecified = value
        End Set
    End Property
End Class
