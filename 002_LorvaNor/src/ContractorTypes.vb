''' <summary>
''' Plain data classes that XmlSerializer maps to and from the XML of a sales and contractor
''' service. They cover orders with nested items and per-item change history, location descriptors,
''' seasons, currencies, consumer and validity categories, and time-period nodes. Each property only
''' reads or writes its private backing field, so all behaviour lies in the serialization
''' attributes. XmlInclude attributes on OrderItem, LocationDescriptor, Category, ConsumerCategory
''' and TimePeriod let the serializer accept and emit the listed subclasses wherever the base type
''' is declared, marked with xsi:type. Optional value-type members are paired with an XmlIgnore'd
''' ...Specified flag: the value is written only while the flag is True, reading sets the flag True
''' when the element is present, and callers must set both.
''' </summary>
<System.SerializableAttribute()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")> _
Public Class OrderStateHistory
    ''' <summary>
    ''' FieldName and FieldValue form a name/value pair held as plain strings; nothing here checks
    ''' the name against any member of OrderItem or Order, and a Nothing string leaves its element
    ''' out of the XML.
    ''' </summary>
    Private fieldNameField As String

    Private fieldValueField As String

    ''' <summary>
    ''' ChangedAt has no Specified companion, so it is always written; an entry whose time was never
    ''' set goes out as DateTime.MinValue (0001-01-01T00:00:00) instead of being omitted.
    ''' </summary>
    Private changedAtField As DateTime

    ''' <summary>
    ''' The four ChangedBy strings are independent of one another; any of them may stay Nothing and
    ''' is then absent from the XML, so readers cannot count on a client, user or point of sale
    ''' being named on every entry.
    ''' </summary>
    Private changedByClientNameField As String

    Private changedByClientExternalIdField As String

    Private changedByUserNameField As String

    Private changedByPointOfSaleNameField As String

    Public Property FieldName() As String
        Get
            Return Me.fieldNameField
        End Get
        Set(ByVal value As String)
            Me.fieldNameField = value
        End Set
    End Property

    Public Property FieldValue() As String
        Get
            Return Me.fieldValueField
        End Get
        Set(ByVal value As String)
            Me.fieldValueField = value
        End Set
    End Property

    Public Property ChangedAt() As DateTime
        Get
            Return Me.changedAtField
        End Get
        Set(ByVal value As DateTime)
            Me.changedAtField = value
        End Set
    End Property

    Public Property ChangedByClientName() As String
        Get
            Return Me.changedByClientNameField
        End Get
        Set(ByVal value As String)
            Me.changedByClientNameField = value
        End Set
    End Property

    Public Property ChangedByClientExternalId() As String
        Get
            Return Me.changedByClientExternalIdField
        End Get
        Set(ByVal value As String)
            Me.changedByClientExternalIdField = value
        End Set
    End Property

    Public Property ChangedByUserName() As String
        Get
            Return Me.changedByUserNameField
        End Get
        Set(ByVal value As String)
            Me.changedByUserNameField = value
        End Set
    End Property

    Public Property ChangedByPointOfSaleName() As String
        Get
            Return Me.changedByPointOfSaleNameField
        End Get
        Set(ByVal value As String)
            Me.changedByPointOfSaleNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Base line item of an order. The XmlInclude lets every OrderItem() array here, in Order and in
''' PackageOrderItem carry PackageOrderItem and TicketOrderItem instances, written with xsi:type so
''' that reading recreates the subclass. Through OrderItems the type is recursive, so items can nest
''' to any depth and the serializer walks each level in turn.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")> _
<System.Xml.Serialization.XmlIncludeAttribute(GetType(PackageOrderItem)), System.Xml.Serialization.XmlIncludeAttribute(GetType(TicketOrderItem))> _
Public Class OrderItem

    ''' <summary>
    ''' String identifier; the class does not check it for uniqueness among sibling or nested items.
    ''' </summary>
    Private idField As String

    Private productIdField As String

    ''' <summary>
    ''' This item's own contact, separate from Order.Contact; both can be set and nothing here
    ''' reconciles them.
    ''' </summary>
    Private contactField As Contact

    ''' <summary>
    ''' Quantity is unsigned, so negative counts cannot be stored; with no Specified flag it is
    ''' always written, and a new item therefore sends 0 until it is set.
    ''' </summary>
    Private quantityField As ULong

    ''' <summary>
    ''' Reference to a Money object; Nothing leaves the element out, and nothing in this class
    ''' multiplies it by Quantity to form a total.
    ''' </summary>
    Private unitPriceField As Money

    ''' <summary>
    ''' Both category ids are plain strings, not links to Category objects, so an id that matches no
    ''' Category.Id is not detected here.
    ''' </summary>
    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

    ''' <summary>
    ''' Enum without a Specified flag, so it is always written; an unset item sends whatever member
    ''' has the underlying value 0.
    ''' </summary>
    Private orderTypeField As OrderTypeCode

    ''' <summary>
    ''' Child items of this item, making the type recursive; a Nothing array leaves the whole
    ''' wrapper element out.
    ''' </summary>
    Private orderItemsField As OrderItem()

    ''' <summary>
    ''' Attribute entries whose item elements use a different namespace from OrderItem's own; the
    ''' XmlArrayItem on the property names it, and it is the same namespace that Category and
    ''' TimePeriod use as their type namespace.
    ''' </summary>
    Private attributesField As Attribute()

    ''' <summary>
    ''' Change history for this item; each entry is an independent OrderStateHistory, and the
    ''' serializer keeps the array order as written.
    ''' </summary>
    Private orderStateHistoriesField As OrderStateHistory()

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    Public Property ProductId() As String
        Get
            Return Me.productIdField
        End Get
        Set(ByVal value As String)
            Me.productIdField = value
        End Set
    End Property

    Public Property Contact() As Contact
        Get
            Return Me.contactField
        End Get
        Set(ByVal value As Contact)
            Me.contactField = value
        End Set
    End Property

    Public Property Quantity() As ULong
        Get
            Return Me.quantityField
        End Get
        Set(ByVal value As ULong)
            Me.quantityField = value
        End Set
    End Property

    Public Property UnitPrice() As Money
        Get
            Return Me.unitPriceField
        End Get
        Set(ByVal value As Money)
            Me.unitPriceField = value
        End Set
    End Property

    Public Property ConsumerCategoryId() As String
        Get
            Return Me.consumerCategoryIdField
        End Get
        Set(ByVal value As String)
            Me.consumerCategoryIdField = value
        End Set
    End Property

    Public Property PriceCategoryId() As String
        Get
            Return Me.priceCategoryIdField
        End Get
        Set(ByVal value As String)
            Me.priceCategoryIdField = value
        End Set
    End Property

    Public Property OrderType() As OrderTypeCode
        Get
            Return Me.orderTypeField
        End Get
        Set(ByVal value As OrderTypeCode)
            Me.orderTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' IsNullable False means null slots are skipped on writing rather than sent as nil elements.
    ''' For example, an array of three items whose middle entry is Nothing reads back as an array of
    ''' two.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property OrderItems() As OrderItem()
        Get
            Return Me.orderItemsField
        End Get
        Set(ByVal value As OrderItem())
            Me.orderItemsField = value
        End Set
    End Property

    ''' <summary>
    ''' Item elements take the namespace named here, not OrderItem's. An Attribute element written
    ''' in OrderItem's own namespace would not match this mapping and would not be read into the
    ''' array.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set(ByVal value As Attribute())
            Me.attributesField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property OrderStateHistories() As OrderStateHistory()
        Get
            Return Me.orderStateHistoriesField
        End Get
        Set(ByVal value As OrderStateHistory())
            Me.orderStateHistoriesField = value
        End Set
    End Property
End Class

''' <summary>
''' Order item that adds a start time, a depot flag, a Value and TicketItems to the inherited
''' members. It is reached through the XmlInclude on OrderItem, so inside OrderItem arrays it
''' appears with an xsi:type marker.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")> _
Public Class TicketOrderItem
    Inherits OrderItem

    ''' <summary>
    ''' Start time of the ticket; meaningful in the XML only together with ValidFromSpecified.
    ''' </summary>
    Private validFromField As DateTime

    ''' <summary>
    ''' ValidFrom is written only while this flag is True. Setting ValidFrom alone, for example to a
    ''' real start time, still produces no element; on reading, the presence of the element sets the
    ''' flag.
    ''' </summary>
    Private validFromFieldSpecified As Boolean

    ''' <summary>
    ''' IsDepotTicket has no Specified flag and is always written, so False is sent explicitly
    ''' rather than omitted.
    ''' </summary>
    Private isDepotTicketField As Boolean

    Private valueField As Value

    ''' <summary>
    ''' Nested TicketItem array; Nothing leaves it out, and null slots are skipped on writing as
    ''' with OrderItem.OrderItems.
    ''' </summary>
    Private ticketItemsField As TicketItem()

    Public Property ValidFrom() As DateTime
        Get
            Return Me.validFromField
        End Get
        Set(ByVal value As DateTime)
            Me.validFromField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML. The serializer links it to ValidFrom only by
    ''' the name pattern ValidFrom plus Specified, so renaming either property breaks that link.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ValidFromSpecified() As Boolean
        Get
            Return Me.validFromFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.validFromFieldSpecified = value
        End Set
    End Property

    Public Property IsDepotTicket() As Boolean
        Get
            Return Me.isDepotTicketField
        End Get
        Set(ByVal value As Boolean)
            Me.isDepotTicketField = value
        End Set
    End Property

    Public Property Value() As Value
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Value)
            ' VB is case-insensitive, so the property, its type and the setter parameter all share
            ' the name Value; inside the setter, value resolves to the parameter, not to the
            ' property.
            Me.valueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property TicketItems() As TicketItem()
        Get
            Return Me.ticketItemsField
        End Get
        Set(ByVal value As TicketItem())
            Me.ticketItemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Order item that groups other items in PackageOrderSubItems in addition to the OrderItems array
''' it inherits. The two arrays are serialized as separate elements, and nothing here keeps them in
''' step.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")> _
Public Class PackageOrderItem
    Inherits OrderItem

    ''' <summary>
    ''' Typed as OrderItem(), so through OrderItem's XmlInclude its entries can themselves be
    ''' TicketOrderItem or PackageOrderItem, which allows packages inside packages.
    ''' </summary>
    Private packageOrderSubItemsField As OrderItem()

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property PackageOrderSubItems() As OrderItem()
        Get
            Return Me.packageOrderSubItemsField
        End Get
        Set(ByVal value As OrderItem())
            Me.packageOrderSubItemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Top-level order holding its own contact, payment and confirmation references, a list of
''' OrderItem trees, attributes and an optional delivery mode and sort order.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")> _
Public Class Order

    Private idField As String

    ''' <summary>
    ''' Always written because there is no Specified flag, so an order whose date was never set
    ''' sends DateTime.MinValue.
    ''' </summary>
    Private dateField As DateTime

    Private contactField As Contact

    ''' <summary>
    ''' Payment, voucher and confirmation references are opaque strings; none is validated here, and
    ''' each one left as Nothing is left out of the XML.
    ''' </summary>
    Private paymentTransactionCodeField As String

    Private voucherNumberField As String

    Private confirmationNumberField As String

    ''' <summary>
    ''' Roots of the item trees; each entry may nest further items and may be any subclass listed in
    ''' OrderItem's XmlInclude.
    ''' </summary>
    Private orderItemsField As OrderItem()

    Private attributesField As Attribute()

    ''' <summary>
    ''' Enums default to their 0 value, so when reading, DeliveryModeSpecified is the only way to
    ''' tell a mode that was not sent from the first enum member.
    ''' </summary>
    Private deliveryModeField As DeliveryModeEnum

    Private deliveryModeFieldSpecified As Boolean

    ''' <summary>
    ''' SortOrder is a Short, range -32768 to 32767, narrower than Category's ULong SortOrder;
    ''' copying a category's order into it needs a range check first.
    ''' </summary>
    Private sortOrderField As Short

    ''' <summary>
    ''' For example, SortOrder = 5 with this flag left False writes no SortOrder element, and a
    ''' reader then sees 0 with the flag False.
    ''' </summary>
    Private sortOrderFieldSpecified As Boolean

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    ''' <summary>
    ''' Brackets escape the VB keyword Date; the XML element is still named Date.
    ''' </summary>
    Public Property [Date]() As DateTime
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As DateTime)
            Me.dateField = value
        End Set
    End Property

    Public Property Contact() As Contact
        Get
            Return Me.contactField
        End Get
        Set(ByVal value As Contact)
            Me.contactField = value
        End Set
    End Property

    Public Property PaymentTransactionCode() As String
        Get
            Return Me.paymentTransactionCodeField
        End Get
        Set(ByVal value As String)
            Me.paymentTransactionCodeField = value
        End Set
    End Property

    Public Property VoucherNumber() As String
        Get
            Return Me.voucherNumberField
        End Get
        Set(ByVal value As String)
            Me.voucherNumberField = value
        End Set
    End Property

    Public Property ConfirmationNumber() As String
        Get
            Return Me.confirmationNumberField
        End Get
        Set(ByVal value As String)
            Me.confirmationNumberField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property OrderItems() As OrderItem()
        Get
            Return Me.orderItemsField
        End Get
        Set(ByVal value As OrderItem())
            Me.orderItemsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set(ByVal value As Attribute())
            Me.attributesField = value
        End Set
    End Property

    Public Property DeliveryMode() As DeliveryModeEnum
        Get
            Return Me.deliveryModeField
        End Get
        Set(ByVal value As DeliveryModeEnum)
            Me.deliveryModeField = value
        End Set
    End Property

    ''' <summary>
    ''' Same name-based pairing: the serializer ties this flag to DeliveryMode only through the
    ''' Specified suffix, and XmlIgnore keeps the flag out of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property DeliveryModeSpecified() As Boolean
        Get
            Return Me.deliveryModeFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.deliveryModeFieldSpecified = value
        End Set
    End Property

    Public Property SortOrder() As Short
        Get
            Return Me.sortOrderField
        End Get
        Set(ByVal value As Short)
            Me.sortOrderField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property SortOrderSpecified() As Boolean
        Get
            Return Me.sortOrderFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.sortOrderFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps one Order together with a Seller; both are plain references that may be Nothing, in which
''' case the matching element is omitted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")> _
Public Class OrderInformation

    Private orderField As Order

    Private sellerField As Seller

    Public Property Order() As Order
        Get
            Return Me.orderField
        End Get
        Set(ByVal value As Order)
            Me.orderField = value
        End Set
    End Property

    Public Property Seller() As Seller
        Get
            Return Me.sellerField
        End Get
        Set(ByVal value As Seller)
            Me.sellerField = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base for the location kinds named in its XmlInclude. Because it is MustInherit it
''' cannot be created, so every element declared as LocationDescriptor must carry an xsi:type naming
''' AreaDescriptor, GateDescriptor or CheckpointDescriptor for reading to succeed.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")> _
<System.Xml.Serialization.XmlIncludeAttribute(GetType(AreaDescriptor)), System.Xml.Serialization.XmlIncludeAttribute(GetType(GateDescriptor)), System.Xml.Serialization.XmlIncludeAttribute(GetType(CheckpointDescriptor))> _
Public MustInherit Class LocationDescriptor

    Private idField As String

    ''' <summary>
    ''' Name and Description each hold one LocalizedText per entry; the array syntax on the field
    ''' name is equivalent to declaring the type as LocalizedText().
    ''' </summary>
    Private nameField() As LocalizedText

    Private descriptionField() As LocalizedText

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    ''' <summary>
    ''' The item namespace is set explicitly because LocationDescriptor's type namespace differs
    ''' from the one the LocalizedText items use. Without it, the items would be written and
    ''' expected in LocationDescriptor's namespace, and existing XML would no longer match.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.descriptionField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds no members; its only effect is the distinct type name written as xsi:type, and all of its
''' data lives in the inherited Id, Name and Description.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")> _
Public Class GateDescriptor
    Inherits LocationDescriptor
End Class

''' <summary>
''' Like GateDescriptor, this carries no data of its own beyond the inherited members; only its
''' xsi:type name sets it apart.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")> _
Public Class CheckpointDescriptor
    Inherits LocationDescriptor
End Class

''' <summary>
''' Third concrete LocationDescriptor kind, with no members of its own; the serializer picks it when
''' xsi:type names it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")> _
Public Class AreaDescriptor
    Inherits LocationDescriptor
End Class

''' <summary>
''' Holds the current and the following season's start and end dates as four XML attributes on one
''' element rather than as child elements.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")> _
Public Class Season

    ''' <summary>
    ''' None of the four dates has a Specified flag, so each is always written, as DateTime.MinValue
    ''' when unset. Nothing here checks that a start precedes its end or that the next season
    ''' follows the actual one.
    ''' </summary>
    Private actualSeasonStartDateField As Date

    Private actualSeasonEndDateField As Date

    Private nextSeasonStartDateField As Date

    Private nextSeasonEndDateField As Date

    ''' <summary>
    ''' With no DataType given, the attribute carries the full date and time, unlike the date-only
    ''' elements of DateCategory.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ActualSeasonStartDate() As Date
        Get
            Return Me.actualSeasonStartDateField
        End Get
        Set(ByVal value As Date)
            Me.actualSeasonStartDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ActualSeasonEndDate() As Date
        Get
            Return Me.actualSeasonEndDateField
        End Get
        Set(ByVal value As Date)
            Me.actualSeasonEndDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property NextSeasonStartDate() As Date
        Get
            Return Me.nextSeasonStartDateField
        End Get
        Set(ByVal value As Date)
            Me.nextSeasonStartDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property NextSeasonEndDate() As Date
        Get
            Return Me.nextSeasonEndDateField
        End Get
        Set(ByVal value As Date)
            Me.nextSeasonEndDateField = value
        End Set
    End Property
End Class


''' <summary>
''' Wrapper around a single chip type code string; a Nothing code leaves the ChipTypeCode element
''' out.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")> _
Public Class ContractorSystemChipType


    Private chipTypeCodeField As String

    Public Property ChipTypeCode() As String
        Get
            Return Me.chipTypeCodeField
        End Get
        Set(value As String)
            ' Assigns the backing field without Me, which has the same effect as the Me. form used
            ' elsewhere in the file.
            chipTypeCodeField = value
        End Set
    End Property
End Class

''' <summary>
''' Currency settings: a code, a rounding rule with its precision, the currency and
''' fractional-currency strings, and three optional numeric details.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")> _
Public Class Currency

    ''' <summary>
    ''' CurrencyCode, RoundingRule and RoundingPrecision have no Specified flags, so all three are
    ''' always written; an unset RoundingPrecision goes out as 0.
    ''' </summary>
    Private currencyCodeField As CurrencyCodeEnum

    Private roundingRuleField As RoundingRuleCodeEnum

    Private roundingPrecisionField As Decimal

    Private currency1Field As String

    Private fractionalCurrencyField As String

    ''' <summary>
    ''' DigitsAfterDecimalPoint, FractionalUnit and ForeignCurrencyIndex are optional, and each is
    ''' written only while its own Specified flag is True. For example, DigitsAfterDecimalPoint = 2
    ''' with its flag False sends nothing, and a reader gets 0 with the flag False.
    ''' </summary>
    Private digitsAfterDecimalPointField As Integer

    Private digitsAfterDecimalPointFieldSpecified As Boolean

    Private fractionalUnitField As Integer

    Private fractionalUnitFieldSpecified As Boolean

    ''' <summary>
    ''' Unsigned, so a negative index cannot be stored.
    ''' </summary>
    Private foreignCurrencyIndexField As ULong

    Private foreignCurrencyIndexFieldSpecified As Boolean

    Public Property CurrencyCode() As CurrencyCodeEnum
        Get
            Return Me.currencyCodeField
        End Get
        Set(ByVal value As CurrencyCodeEnum)
            Me.currencyCodeField = value
        End Set
    End Property

    Public Property RoundingRule() As RoundingRuleCodeEnum
        Get
            Return Me.roundingRuleField
        End Get
        Set(ByVal value As RoundingRuleCodeEnum)
            Me.roundingRuleField = value
        End Set
    End Property

    Public Property RoundingPrecision() As Decimal
        Get
            Return Me.roundingPrecisionField
        End Get
        Set(ByVal value As Decimal)
            Me.roundingPrecisionField = value
        End Set
    End Property

    ''' <summary>
    ''' The XML element is named Currency while the property is Currency1, so renaming the property
    ''' leaves the XML unchanged; changing the name in this attribute changes the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Currency")> _
    Public Property Currency1() As String
        Get
            Return Me.currency1Field
        End Get
        Set(ByVal value As String)
            Me.currency1Field = value
        End Set
    End Property

    Public Property FractionalCurrency() As String
        Get
            Return Me.fractionalCurrencyField
        End Get
        Set(ByVal value As String)
            Me.fractionalCurrencyField = value
        End Set
    End Property

    Public Property DigitsAfterDecimalPoint() As Integer
        Get
            Return Me.digitsAfterDecimalPointField
        End Get
        Set(ByVal value As Integer)
            Me.digitsAfterDecimalPointField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property DigitsAfterDecimalPointSpecified() As Boolean
        Get
            Return Me.digitsAfterDecimalPointFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.digitsAfterDecimalPointFieldSpecified = value
        End Set
    End Property

    Public Property FractionalUnit() As Integer
        Get
            Return Me.fractionalUnitField
        End Get
        Set(ByVal value As Integer)
            Me.fractionalUnitField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FractionalUnitSpecified() As Boolean
        Get
            Return Me.fractionalUnitFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.fractionalUnitFieldSpecified = value
        End Set
    End Property

    Public Property ForeignCurrencyIndex() As ULong
        Get
            Return Me.foreignCurrencyIndexField
        End Get
        Set(ByVal value As ULong)
            Me.foreignCurrencyIndexField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ForeignCurrencyIndexSpecified() As Boolean
        Get
            Return Me.foreignCurrencyIndexFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.foreignCurrencyIndexFieldSpecified = value
        End Set
    End Property

End Class

''' <summary>
''' Base for the category kinds named in its XmlInclude. Unlike TimePeriod and LocationDescriptor it
''' is not MustInherit, so a plain Category can be created and serialized without any xsi:type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
<System.Xml.Serialization.XmlIncludeAttribute(GetType(ValidityCategory)), System.Xml.Serialization.XmlIncludeAttribute(GetType(ConsumerCategory)), System.Xml.Serialization.XmlIncludeAttribute(GetType(AgeCategory)), System.Xml.Serialization.XmlIncludeAttribute(GetType(DateCategory))> _
Public Class Category

    Private idField As String

    Private nameField() As LocalizedText

    Private descriptionField() As LocalizedText

    ''' <summary>
    ''' ULong sort key, written only while SortOrderSpecified is True; a category sent without it
    ''' reads back as 0 with the flag False.
    ''' </summary>
    Private sortOrderField As ULong

    Private sortOrderFieldSpecified As Boolean

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    ''' <summary>
    ''' There is no Namespace override here because the LocalizedText items share Category's own
    ''' type namespace, which LocationDescriptor has to name explicitly.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.descriptionField = value
        End Set
    End Property

    Public Property SortOrder() As ULong
        Get
            Return Me.sortOrderField
        End Get
        Set(ByVal value As ULong)
            Me.sortOrderField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property SortOrderSpecified() As Boolean
        Get
            Return Me.sortOrderFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.sortOrderFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Category with a validity amount and unit, plus an optional variable flag and optional lower and
''' upper bounds.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class ValidityCategory
    Inherits Category
    ''' <summary>
    ''' ValidityValue and ValueUnit have no Specified flags and are always written, so an unset
    ''' category sends 0 and the unit enum's 0 value.
    ''' </summary>
    Private validityValueField As Decimal

    Private valueUnitField As ValueUnitEnum
    ''' <summary>
    ''' Variable is optional: it is written only while VariableSpecified is True, so an omitted flag
    ''' and an explicit False read back differently.
    ''' </summary>
    Private variableField As Boolean

    Private variableFieldSpecified As Boolean

    ''' <summary>
    ''' MinValue and MaxValue are optional and independent, so either can be sent without the other.
    ''' Nothing here checks that MinValue is at most MaxValue or that ValidityValue lies between
    ''' them.
    ''' </summary>
    Private minValueField As Decimal

    Private minValueFieldSpecified As Boolean

    Private maxValueField As Decimal

    Private maxValueFieldSpecified As Boolean

    ''' <summary>
    ''' Declared without parentheses, unlike the other properties; in VB this makes no difference to
    ''' the property.
    ''' </summary>
    Public Property ValidityValue As Decimal
        Get
            Return Me.validityValueField
        End Get
        Set(value As Decimal)
            Me.validityValueField = value
        End Set
    End Property
    Public Property ValueUnit As ValueUnitEnum
        Get
            Return Me.valueUnitField
        End Get
        Set(value As ValueUnitEnum)
            Me.valueUnitField = value
        End Set
    End Property
    Public Property Variable() As Boolean
        Get
            Return Me.variableField
        End Get
        Set(ByVal value As Boolean)
            Me.variableField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property VariableSpecified() As Boolean
        Get
            Return Me.variableFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.variableFieldSpecified = value
        End Set
    End Property

    Public Property MinValue() As Decimal
        Get
            Return Me.minValueField
        End Get
        Set(ByVal value As Decimal)
            Me.minValueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MinValueSpecified() As Boolean
        Get
            Return Me.minValueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minValueFieldSpecified = value
        End Set
    End Property

    Public Property MaxValue() As Decimal
        Get
            Return Me.maxValueField
        End Get
        Set(ByVal value As Decimal)
            Me.maxValueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MaxValueSpecified() As Boolean
        Get
            Return Me.maxValueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxValueFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Adds no members to Category. Its own XmlInclude repeats DateCategory and AgeCategory so the
''' serializer knows both wherever ConsumerCategory is the declared type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
<System.Xml.Serialization.XmlIncludeAttribute(GetType(DateCategory)), System.Xml.Serialization.XmlIncludeAttribute(GetType(AgeCategory))> _
Public Class ConsumerCategory
    Inherits Category
End Class

''' <summary>
''' ConsumerCategory bounded by dates: a general from/to pair plus separate male and female pairs,
''' with each of the six dates optional.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class DateCategory
    Inherits ConsumerCategory

    ''' <summary>
    ''' Each date is written only while its Specified flag is True, so any bound can be left open.
    ''' Nothing checks that a From date precedes its To date.
    ''' </summary>
    Private fromDateField As Date

    Private fromDateFieldSpecified As Boolean

    Private toDateField As Date

    Private toDateFieldSpecified As Boolean

    Private maleFromDateField As Date

    Private maleFromDateFieldSpecified As Boolean

    Private maleToDateField As Date

    Private maleToDateFieldSpecified As Boolean

    Private femaleFromDateField As Date

    Private femaleFromDateFieldSpecified As Boolean

    Private femaleToDateField As Date

    Private femaleToDateFieldSpecified As Boolean

    ''' <summary>
    ''' DataType date writes only the calendar day; the time part is dropped, so a value of 14:30 on
    ''' some day reads back as midnight of that day.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property FromDate() As Date
        Get
            Return Me.fromDateField
        End Get
        Set(ByVal value As Date)
            Me.fromDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FromDateSpecified() As Boolean
        Get
            Return Me.fromDateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.fromDateFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property ToDate() As Date
        Get
            Return Me.toDateField
        End Get
        Set(ByVal value As Date)
            Me.toDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ToDateSpecified() As Boolean
        Get
            Return Me.toDateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.toDateFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' The male and female pairs are stored apart from FromDate and ToDate; the class derives none
    ''' of them from another, so callers choose which pair applies.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property MaleFromDate() As Date
        Get
            Return Me.maleFromDateField
        End Get
        Set(ByVal value As Date)
            Me.maleFromDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MaleFromDateSpecified() As Boolean
        Get
            Return Me.maleFromDateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maleFromDateFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property MaleToDate() As Date
        Get
            Return Me.maleToDateField
        End Get
        Set(ByVal value As Date)
            Me.maleToDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MaleToDateSpecified() As Boolean
        Get
            Return Me.maleToDateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maleToDateFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property FemaleFromDate() As Date
        Get
            Return Me.femaleFromDateField
        End Get
        Set(ByVal value As Date)
            Me.femaleFromDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FemaleFromDateSpecified() As Boolean
        Get
            Return Me.femaleFromDateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.femaleFromDateFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property FemaleToDate() As Date
        Get
            Return Me.femaleToDateField
        End Get
        Set(ByVal value As Date)
            Me.femaleToDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FemaleToDateSpecified() As Boolean
        Get
            Return Me.femaleToDateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.femaleToDateFieldSpecified = value
        End Set
    End Property

End Class

''' <summary>
''' ConsumerCategory bounded by ages: a general minimum and maximum plus separate male and female
''' bounds, each a Long with its own Specified flag.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class AgeCategory
    Inherits ConsumerCategory

    ''' <summary>
    ''' The class only stores these numbers and applies no comparison, so it checks neither that a
    ''' minimum is at most its maximum nor that an age is non-negative.
    ''' </summary>
    Private minAgeIncludedField As Long

    Private minAgeIncludedFieldSpecified As Boolean

    Private maxAgeIncludedField As Long

    Private maxAgeIncludedFieldSpecified As Boolean

    ''' <summary>
    ''' The male and female bounds are independent of the general ones; setting them does not change
    ''' MinAgeIncluded or MaxAgeIncluded, or the reverse.
    ''' </summary>
    Private maleMinAgeInclField As Long

    Private maleMinAgeInclFieldSpecified As Boolean

    Private maleMaxAgeInclField As Long

    Private maleMaxAgeInclFieldSpecified As Boolean

    Private femaleMinAgeInclField As Long

    Private femaleMinAgeInclFieldSpecified As Boolean

    Private femaleMaxAgeInclField As Long

    Private femaleMaxAgeInclFieldSpecified As Boolean

    ''' <summary>
    ''' A 0 sent with MinAgeIncludedSpecified True is written explicitly, while the flag False omits
    ''' the bound entirely, so a zero age and an absent bound stay distinct.
    ''' </summary>
    Public Property MinAgeIncluded() As Long
        Get
            Return Me.minAgeIncludedField
        End Get
        Set(ByVal value As Long)
            Me.minAgeIncludedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MinAgeIncludedSpecified() As Boolean
        Get
            Return Me.minAgeIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minAgeIncludedFieldSpecified = value
        End Set
    End Property

    Public Property MaxAgeIncluded() As Long
        Get
            Return Me.maxAgeIncludedField
        End Get
        Set(ByVal value As Long)
            Me.maxAgeIncludedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MaxAgeIncludedSpecified() As Boolean
        Get
            Return Me.maxAgeIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxAgeIncludedFieldSpecified = value
        End Set
    End Property

    Public Property MaleMinAgeIncl() As Long
        Get
            Return Me.maleMinAgeInclField
        End Get
        Set(ByVal value As Long)
            Me.maleMinAgeInclField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MaleMinAgeInclSpecified() As Boolean
        Get
            Return Me.maleMinAgeInclFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maleMinAgeInclFieldSpecified = value
        End Set
    End Property

    Public Property MaleMaxAgeIncl() As Long
        Get
            Return Me.maleMaxAgeInclField
        End Get
        Set(ByVal value As Long)
            Me.maleMaxAgeInclField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MaleMaxAgeInclSpecified() As Boolean
        Get
            Return Me.maleMaxAgeInclFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maleMaxAgeInclFieldSpecified = value
        End Set
    End Property

    Public Property FemaleMinAgeIncl() As Long
        Get
            Return Me.femaleMinAgeInclField
        End Get
        Set(ByVal value As Long)
            Me.femaleMinAgeInclField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FemaleMinAgeInclSpecified() As Boolean
        Get
            Return Me.femaleMinAgeInclFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.femaleMinAgeInclFieldSpecified = value
        End Set
    End Property

    Public Property FemaleMaxAgeIncl() As Long
        Get
            Return Me.femaleMaxAgeInclField
        End Get
        Set(ByVal value As Long)
            Me.femaleMaxAgeInclField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FemaleMaxAgeInclSpecified() As Boolean
        Get
            Return Me.femaleMaxAgeInclFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.femaleMaxAgeInclFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base of the time-period nodes, series and ranges named in XmlInclude. Because it is
''' MustInherit, every element declared as TimePeriod must carry an xsi:type naming a concrete
''' subclass.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
<System.Xml.Serialization.XmlIncludeAttribute(GetType(AndTimePeriodNode)), System.Xml.Serialization.XmlIncludeAttribute(GetType(OrTimePeriodNode)), System.Xml.Serialization.XmlIncludeAttribute(GetType(NotTimePeriodNode)), System.Xml.Serialization.XmlIncludeAttribute(GetType(TimePeriodSeriesBase)), System.Xml.Serialization.XmlIncludeAttribute(GetType(WeekdayTimePeriodSeries)), System.Xml.Serialization.XmlIncludeAttribute(GetType(DailyTimePeriodSeries)), System.Xml.Serialization.XmlIncludeAttribute(GetType(MonthlyTimePeriodSeries)), System.Xml.Serialization.XmlIncludeAttribute(GetType(YearlyTimePeriodSeries)), System.Xml.Serialization.XmlIncludeAttribute(GetType(TimeRange))> _
Public MustInherit Class TimePeriod

    ''' <summary>
    ''' Plain string id; the class enforces neither uniqueness nor format.
    ''' </summary>
    Private idField As String

    Private nameField() As LocalizedText

    Private descriptionField() As LocalizedText

    ''' <summary>
    ''' Free string that nothing in this class checks or uses; periods sharing a value are not
    ''' grouped here.
    ''' </summary>
    Private groupIdField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.descriptionField = value
        End Set
    End Property

    Public Property GroupId() As String
        Get
            Return Me.groupIdField
        End Get
        Set(ByVal value As String)
            Me.groupIdField = value
        End Set
    End Property
End Class


''' <summary>
''' Node with a single operand held as a string id.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class NotTimePeriodNode
    Inherits TimePeriod

    ''' <summary>
    ''' The operand is a string, not a TimePeriod reference, so any link to another period's Id must
    ''' be made by matching strings, and nothing in this class confirms that such a period exists.
    ''' </summary>
    Private operandIDField As String

    Public Property OperandID() As String
        Get
            Return Me.operandIDField
        End Get
        Set(ByVal value As String)
            Me.operandIDField = value
        End Set
    End Property
End Class

''' <summary>
''' Node with two operands, each held as a string id, serialized as two separate elements.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class OrTimePeriodNode
    Inherits TimePeriod

    ''' <summary>
    ''' Operand1ID and Operand2ID are independent; either may be Nothing and its element is then
    ''' omitted, so a reader cannot assume both operands are present.
    ''' </summary>
    Private operand1IDField As String

    Private operand2IDField As String

    Public Property Operand1ID() As String
        Get
            Return Me.operand1IDField
        End Get
        Set(ByVal value As String)
            Me.operand1IDField = value
        End Set
    End Property

    ''' <summary>
    ''' Like Operand1ID, a plain string with no check that it names the Id of any TimePeriod.
    ''' </summary>
    Public Property Operand2ID() As String
        Get
            Return Me.operand2IDField
        End Get
        Set(ByVal value As String)
            Me.operand2IDField = value
        End Set
    End Property
End Class
