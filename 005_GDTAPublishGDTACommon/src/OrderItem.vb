' One line of an order in the sales namespace, holding product and category ids, a contact,
' quantity, unit price, order type, attributes, state history and nested child items. The class is
' not abstract, so a plain OrderItem can be serialized. The XmlInclude list also lets the
' serializer accept TicketOrderItem and PackageOrderItem wherever an OrderItem is declared,
' including inside the nested OrderItems array. Because OrderItems holds this same type, items
' form a tree of any depth.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TicketOrderItem)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(PackageOrderItem)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class OrderItem

    Private idField As String

    Private productIdField As String

    Private contactField As Contact

    ''' <summary>
    ''' Quantity is an unsigned 64-bit value written as xs:unsignedLong, so it can never be
    ''' negative. With no Specified flag it is always written, as 0 when never set.
    ''' </summary>
    Private quantityField As ULong

    Private unitPriceField As Money

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

    Private orderTypeField As OrderTypeCode

    Private orderItemsField() As OrderItem

    Private attributesField As Attribute()

    Private orderStateHistoriesField() As OrderStateHistory

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property

    Public Property ProductId() As String
        Get
            Return Me.productIdField
        End Get
        Set
            Me.productIdField = value
        End Set
    End Property

    ''' <summary>
    ''' An item may carry its own contact, distinct from the order-level Order.Contact; it is
    ''' omitted while Nothing.
    ''' </summary>
    Public Property Contact() As Contact
        Get
            Return Me.contactField
        End Get
        Set
            Me.contactField = value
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

    Public Property UnitPrice() As Money
        Get
            Return Me.unitPriceField
        End Get
        Set
            Me.unitPriceField = value
        End Set
    End Property

    Public Property ConsumerCategoryId() As String
        Get
            Return Me.consumerCategoryIdField
        End Get
        Set
            Me.consumerCategoryIdField = value
        End Set
    End Property

    Public Property PriceCategoryId() As String
        Get
            Return Me.priceCategoryIdField
        End Get
        Set
            Me.priceCategoryIdField = value
        End Set
    End Property

    ''' <summary>
    ''' OrderType has no Specified flag, so every item is serialized with an order type, which is
    ''' the enum's default if never assigned.
    ''' </summary>
    Public Property OrderType() As OrderTypeCode
        Get
            Return Me.orderTypeField
        End Get
        Set
            Me.orderTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' Child items may themselves be TicketOrderItem or PackageOrderItem instances; Nothing entries
    ''' are skipped because IsNullable is False.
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

    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)>  _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set
            Me.attributesField = value
        End Set
    End Property

    ''' <summary>
    ''' State history entries are kept in the order they were assigned. The serializer neither sorts
    ''' them by ChangedAt nor removes duplicates.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)>  _
    Public Property OrderStateHistories() As OrderStateHistory()
        Get
            Return Me.orderStateHistoriesField
        End Get
        Set
            Me.orderStateHistoriesField = value
        End Set
    End Property
End Class
