' Declares XML-serializable data classes for a catalog: print masks and their items, tax rates,
' price lists, package contents, validation providers, several key/value map entries, calculation
' settings and the abstract Product base. Each class only holds fields behind plain get/set
' properties and has no logic of its own. Objects link to each other either by holding them
' directly (a PrintMask holds its PrintMaskItem array) or by string ids
' (PriceListItem.PackageItemOfId, Product.TaxRateId), which this code never resolves. The XML
' shape comes entirely from the attributes: XmlArrayItem wraps arrays in a container element,
' XmlElement writes repeated elements with no wrapper, and each XmlIgnore'd *Specified flag
' decides whether its value element is written. XmlSerializer writes elements in the order the
' properties are declared, so reordering properties changes the output.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Xml.Serialization
Imports LorvaNor.Helper


Imports Attribute = LorvaNor.Common.Attribute

''' <summary>
''' Text item for a print mask, adding font, colour, alignment and format flags to the inherited
''' PrintMaskItem members; it can sit in PrintMask.PrintMaskItems because that array is typed as the
''' base class.
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
Public Class TextPrintMaskItem
    Inherits PrintMaskItem

    ''' <summary>
    ''' Array of text pieces printed with this item's shared font, colour and alignment settings.
    ''' </summary>
    Private textPrintItemsField As TextPrintItem()

    Private fontField As Font

    Private textColorField As Color

    Private alignmentField As StringAlignmentEnum

    Private lineAlignmentField As StringAlignmentEnum

    ''' <summary>
    ''' Holds several flags as an array of enum values rather than one combined bit value, so each
    ''' flag becomes its own XML element.
    ''' </summary>
    Private stringFormatFlagsField As StringFormatFlagEnum()

    ''' <summary>
    ''' Decimal with no Specified flag, so it is written even when never set, as 0.
    ''' </summary>
    Private heightField As Decimal

    ''' <summary>
    ''' XmlArrayItem gives a wrapper element named TextPrintItems with one TextPrintItem child per
    ''' entry; IsNullable False means Nothing entries are left out instead of written as nil
    ''' elements.
    ''' </summary>
    <XmlArrayItem(IsNullable:=False)> _
    Public Property TextPrintItems() As TextPrintItem()
        Get
            ' Returns the stored array itself, not a copy, so a caller that changes its elements
            ' changes this item.
            Return Me.textPrintItemsField
        End Get
        Set(ByVal value As TextPrintItem())
            Me.textPrintItemsField = value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return Me.fontField
        End Get
        Set(ByVal value As Font)
            Me.fontField = value
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return Me.textColorField
        End Get
        Set(ByVal value As Color)
            Me.textColorField = value
        End Set
    End Property

    ''' <summary>
    ''' Alignment and LineAlignment share one enum type; as value fields they are always written,
    ''' and an unset one holds the enum's zero value.
    ''' </summary>
    Public Property Alignment() As StringAlignmentEnum
        Get
            Return Me.alignmentField
        End Get
        Set(ByVal value As StringAlignmentEnum)
            Me.alignmentField = value
        End Set
    End Property

    Public Property LineAlignment() As StringAlignmentEnum
        Get
            Return Me.lineAlignmentField
        End Get
        Set(ByVal value As StringAlignmentEnum)
            Me.lineAlignmentField = value
        End Set
    End Property

    ''' <summary>
    ''' Each flag is written as a StringFormatFlag element inside a StringFormatFlags wrapper, e.g.
    ''' two flags give one wrapper with two StringFormatFlag children.
    ''' </summary>
    <XmlArrayItem("StringFormatFlag", IsNullable:=False)> _
    Public Property StringFormatFlags() As StringFormatFlagEnum()
        Get
            Return Me.stringFormatFlagsField
        End Get
        Set(ByVal value As StringFormatFlagEnum())
            Me.stringFormatFlagsField = value
        End Set
    End Property

    Public Property Height() As Decimal
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Decimal)
            Me.heightField = value
        End Set
    End Property
End Class

''' <summary>
''' A printable layout with a size, a printer type and its items, plus localized name and
''' description; other classes point at it only through its Id string.
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DebuggerStepThrough()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DesignerCategory("code")> _
Public Class PrintMask

    Private idField As String

    Private nameField As LocalizedText()

    ''' <summary>
    ''' Kept as a plain string, not a PrintMask reference, so serializing a mask never pulls another
    ''' mask's data into the output.
    ''' </summary>
    Private basePrintMaskField As String

    Private descriptionField As LocalizedText()

    ''' <summary>
    ''' Width and Height are Decimals with no Specified flag, so both appear in the XML even when
    ''' left at 0.
    ''' </summary>
    Private widthField As Decimal

    Private heightField As Decimal

    Private printerTypeField As String

    Private printMaskItemsField As PrintMaskItem()

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    ''' <summary>
    ''' The wrapper element Name stays in the catalog namespace while each LocalizedText child is
    ''' written in the common namespace set here.
    ''' </summary>
    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As LocalizedText())
            Me.nameField = value
        End Set
    End Property

    Public Property BasePrintMask() As String
        Get
            Return Me.basePrintMaskField
        End Get
        Set(ByVal value As String)
            Me.basePrintMaskField = value
        End Set
    End Property

    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As LocalizedText())
            Me.descriptionField = value
        End Set
    End Property

    Public Property Width() As Decimal
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Decimal)
            Me.widthField = value
        End Set
    End Property

    Public Property Height() As Decimal
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Decimal)
            Me.heightField = value
        End Set
    End Property

    Public Property PrinterType() As String
        Get
            Return Me.printerTypeField
        End Get
        Set(ByVal value As String)
            Me.printerTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' Items are typed as the base PrintMaskItem, so one array can mix subtypes such as
    ''' TextPrintMaskItem.
    ''' </summary>
    <XmlArrayItem(IsNullable:=False)> _
    Public Property PrintMaskItems() As PrintMaskItem()
        Get
            Return Me.printMaskItemsField
        End Get
        Set(ByVal value As PrintMaskItem())
            Me.printMaskItemsField = value
        End Set
    End Property
End Class

' <summary>
' A tax rate item.
' </summary>
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<Serializable()> _
Public Class TaxRateItem


    ''' <summary>
    ''' One dated rate entry within a TaxRate; the class has no link back to its owning TaxRate, so
    ''' ownership exists only through TaxRate.TaxRateItems.
    ''' </summary>
    Private taxRatePercentageField As Decimal

    Private validFromField As Date

    Private fiscalIdField As String


    ''' <summary>
    ''' Written even when unset, as 0, because it has no Specified flag.
    ''' </summary>
    Public Property TaxRatePercentage() As Decimal
        Get
            Return Me.taxRatePercentageField
        End Get
        Set(ByVal value As Decimal)
            Me.taxRatePercentageField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType "date" writes only the calendar date, so a value with a time of day comes back with
    ''' the time at midnight after a round trip.
    ''' </summary>
    <XmlElement(DataType:="date")> _
    Public Property ValidFrom() As Date
        Get
            Return Me.validFromField
        End Get
        Set(ByVal value As Date)
            Me.validFromField = value
        End Set
    End Property

    ''' <summary>
    ''' Plain string copied into the XML as is; an unset value (Nothing) writes no element.
    ''' </summary>
    Public Property FiscalId() As String
        Get
            Return Me.fiscalIdField
        End Get
        Set(ByVal value As String)
            Me.fiscalIdField = value
        End Set
    End Property
End Class

''' <summary>
''' A tax rate Products point to by Id through Product.TaxRateId, holding the dated TaxRateItem
''' entries.
''' </summary>
<Serializable()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
Public Class TaxRate

    Private idField As String

    Private descriptionField As LocalizedText()

    Private taxRateItemsField As TaxRateItem()

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As LocalizedText())
            Me.descriptionField = value
        End Set
    End Property

    ''' <summary>
    ''' No ordering or overlap check is made on the items' ValidFrom values; whatever array is set
    ''' is written in the order given.
    ''' </summary>
    <XmlArrayItem(IsNullable:=False)> _
    Public Property TaxRateItems() As TaxRateItem()
        Get
            Return Me.taxRateItemsField
        End Get
        Set(ByVal value As TaxRateItem())
            Me.taxRateItemsField = value
        End Set
    End Property
End Class

''' <summary>
''' One entry of a price list, carrying a Value, an optional quantity, a unit price, a priority and
''' optional range bounds (ValueUntil, IntervalStep).
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
Public Class PriceListItem

    Private timePeriodIdField As String

    ''' <summary>
    ''' Paired with quantityFieldSpecified: a ULong cannot be Nothing, so the flag alone decides
    ''' whether Quantity is written.
    ''' </summary>
    Private quantityField As ULong

    Private quantityFieldSpecified As Boolean

    Private valueField As Value

    ''' <summary>
    ''' Unlike Quantity there is no Specified flag, so Priority is written even when unset, as 0.
    ''' </summary>
    Private priorityField As ULong

    ''' <summary>
    ''' Attribute here is the imported alias for LorvaNor.Common.Attribute, not System.Attribute.
    ''' </summary>
    Private attributesField As Attribute()

    ''' <summary>
    ''' AdditionalProductItemOfId and PackageItemOfId are plain id strings; nothing here checks that
    ''' the id exists or that only one of them is set.
    ''' </summary>
    Private additionalProductItemOfIdField As String

    Private packageItemOfIdField As String

    Private isTemplateField As Boolean

    ''' <summary>
    ''' Reference-typed Money; if left Nothing the UnitPrice element is simply not written.
    ''' </summary>
    Private unitPriceField As Money

    ''' <summary>
    ''' ValueUntil and IntervalStep are optional through being Nothing, not through a Specified
    ''' flag.
    ''' </summary>
    Private valueUntilField As Value

    Private intervalStepField As Value

    Public Property TimePeriodId() As String
        Get
            Return Me.timePeriodIdField
        End Get
        Set(ByVal value As String)
            Me.timePeriodIdField = value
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

    ''' <summary>
    ''' XmlIgnore keeps the flag out of the XML; XmlSerializer writes Quantity only when this is
    ''' True and sets it True when it reads a Quantity element. Setting Quantity to 5 while this
    ''' stays False writes no Quantity element.
    ''' </summary>
    <XmlIgnore()> _
    Public Property QuantitySpecified() As Boolean
        Get
            Return Me.quantityFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.quantityFieldSpecified = value
        End Set
    End Property

    Public Property Value() As Value
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Value)
            Me.valueField = value
        End Set
    End Property

    Public Property Priority() As ULong
        Get
            Return Me.priorityField
        End Get
        Set(ByVal value As ULong)
            Me.priorityField = value
        End Set
    End Property

    ''' <summary>
    ''' Wrapper Attributes in the catalog namespace, with each Attribute child in the common
    ''' namespace.
    ''' </summary>
    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set(ByVal value As Attribute())
            Me.attributesField = value
        End Set
    End Property

    Public Property AdditionalProductItemOfId() As String
        Get
            Return Me.additionalProductItemOfIdField
        End Get
        Set(ByVal value As String)
            Me.additionalProductItemOfIdField = value
        End Set
    End Property

    Public Property PackageItemOfId() As String
        Get
            Return Me.packageItemOfIdField
        End Get
        Set(ByVal value As String)
            Me.packageItemOfIdField = value
        End Set
    End Property

    Public Property IsTemplate() As Boolean
        Get
            Return Me.isTemplateField
        End Get
        Set(ByVal value As Boolean)
            Me.isTemplateField = value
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

    Public Property ValueUntil() As Value
        Get
            Return Me.valueUntilField
        End Get
        Set(ByVal value As Value)
            Me.valueUntilField = value
        End Set
    End Property

    Public Property IntervalStep() As Value
        Get
            Return Me.intervalStepField
        End Get
        Set(ByVal value As Value)
            Me.intervalStepField = value
        End Set
    End Property
End Class

''' <summary>
''' A named price list with optional validity dates, a price type, a group id and its entries.
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DebuggerStepThrough()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DesignerCategory("code")> _
Public Class PriceList

    Private idField As String

    Private nameField As LocalizedText()

    ''' <summary>
    ''' Start and end dates each have their own Specified flag, so either bound can be missing;
    ''' nothing here checks that the start comes before the end.
    ''' </summary>
    Private validityStartDateField As Date

    Private validityStartDateFieldSpecified As Boolean

    Private validityEndDateField As Date

    Private validityEndDateFieldSpecified As Boolean

    Private isTemplateField As Boolean

    ''' <summary>
    ''' Enum with no Specified flag, so Type is always written; an unset list carries the enum's
    ''' zero value.
    ''' </summary>
    Private typeField As PriceTypeEnum

    Private priceListItemField As PriceListItem()

    Private groupIdField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As LocalizedText())
            Me.nameField = value
        End Set
    End Property

    Public Property ValidityStartDate() As Date
        Get
            Return Me.validityStartDateField
        End Get
        Set(ByVal value As Date)
            Me.validityStartDateField = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set True together with ValidityStartDate, or the date is dropped when serializing; a
    ''' deserialized list without the element keeps this False and the date at Date.MinValue.
    ''' </summary>
    <XmlIgnore()> _
    Public Property ValidityStartDateSpecified() As Boolean
        Get
            Return Me.validityStartDateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.validityStartDateFieldSpecified = value
        End Set
    End Property

    Public Property ValidityEndDate() As Date
        Get
            Return Me.validityEndDateField
        End Get
        Set(ByVal value As Date)
            Me.validityEndDateField = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property ValidityEndDateSpecified() As Boolean
        Get
            Return Me.validityEndDateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.validityEndDateFieldSpecified = value
        End Set
    End Property

    Public Property IsTemplate() As Boolean
        Get
            Return Me.isTemplateField
        End Get
        Set(ByVal value As Boolean)
            Me.isTemplateField = value
        End Set
    End Property

    ''' <summary>
    ''' Brackets are needed because Type is a reserved word in Visual Basic; the XML element is
    ''' still named Type.
    ''' </summary>
    Public Property [Type]() As PriceTypeEnum
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As PriceTypeEnum)
            Me.typeField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement on an array writes one PriceListItem element per entry directly under PriceList,
    ''' with no wrapper; an empty or Nothing array writes none.
    ''' </summary>
    <XmlElement("PriceListItem")> _
    Public Property PriceListItem() As PriceListItem()
        Get
            Return Me.priceListItemField
        End Get
        Set(ByVal value As PriceListItem())
            Me.priceListItemField = value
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
''' Optional lower and upper quantity bounds; each is written only when its Specified flag is True,
''' and no check keeps MinQuantity at or below MaxQuantity.
''' </summary>
<Serializable()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DebuggerStepThrough()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
Public Class VariableQuantityInput

    Private minQuantityField As ULong

    Private minQuantityFieldSpecified As Boolean

    Private maxQuantityField As ULong

    Private maxQuantityFieldSpecified As Boolean

    Public Property MinQuantity() As ULong
        Get
            Return Me.minQuantityField
        End Get
        Set(ByVal value As ULong)
            Me.minQuantityField = value
        End Set
    End Property

    ''' <summary>
    ''' Set True whenever MinQuantity is assigned, or the bound is left out of the XML.
    ''' </summary>
    <XmlIgnore()> _
    Public Property MinQuantitySpecified() As Boolean
        Get
            Return Me.minQuantityFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minQuantityFieldSpecified = value
        End Set
    End Property

    Public Property MaxQuantity() As ULong
        Get
            Return Me.maxQuantityField
        End Get
        Set(ByVal value As ULong)
            Me.maxQuantityField = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as MinQuantitySpecified; with both flags False the element is written empty.
    ''' </summary>
    <XmlIgnore()> _
    Public Property MaxQuantitySpecified() As Boolean
        Get
            Return Me.maxQuantityFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxQuantityFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' One product line inside a package: a product id with a fixed Quantity, plus an optional
''' VariablePackageItem holding quantity bounds.
''' </summary>
<Serializable()> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PackageItem

    Private productIdField As String

    ''' <summary>
    ''' Has no Specified flag, so a fixed quantity is written even when VariablePackageItem is used,
    ''' as 0 if never set.
    ''' </summary>
    Private quantityField As ULong

    Private variablePackageItemField As VariableQuantityInput

    Private consumerCategoryIdField As String

    Private attributesField As Attribute()

    Public Property ProductId() As String
        Get
            Return Me.productIdField
        End Get
        Set(ByVal value As String)
            Me.productIdField = value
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

    ''' <summary>
    ''' Nothing means no VariablePackageItem element is written.
    ''' </summary>
    Public Property VariablePackageItem() As VariableQuantityInput
        Get
            Return Me.variablePackageItemField
        End Get
        Set(ByVal value As VariableQuantityInput)
            Me.variablePackageItemField = value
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

    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set(ByVal value As Attribute())
            Me.attributesField = value
        End Set
    End Property
End Class

''' <summary>
''' Three string fields; any left as Nothing is left out of the XML.
''' </summary>
<Serializable()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
Public Class ValidationProvider

    Private idField As String

    Private nameField As String

    Private additionalNameField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property AdditionalName() As String
        Get
            Return Me.additionalNameField
        End Get
        Set(ByVal value As String)
            Me.additionalNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Result half of a print-mask map entry: the ids of the print mask and ticket media to use.
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
Public Class PrintMaskMapItemValue

    Private printMaskIdField As String

    Private ticketMediaIdField As String

    Public Property PrintMaskId() As String
        Get
            Return Me.printMaskIdField
        End Get
        Set(ByVal value As String)
            Me.printMaskIdField = value
        End Set
    End Property

    Public Property TicketMediaId() As String
        Get
            Return Me.ticketMediaIdField
        End Get
        Set(ByVal value As String)
            Me.ticketMediaIdField = value
        End Set
    End Property
End Class

''' <summary>
''' Lookup half of a print-mask map entry. TicketMediaType and PrintMaskUsage are enums with no
''' Specified flag, so they are always written; the id strings and Attributes are written only when
''' not Nothing.
''' </summary>
<Serializable()> _
<DesignerCategory("code")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DebuggerStepThrough()> _
Public Class PrintMaskMapItemKey

    Private ticketMediaTypeField As TicketMediaTypeEnum

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

    Private attributesField As Attribute()

    Private printMaskUsageField As PrintMaskUsageEnum

    Public Property TicketMediaType() As TicketMediaTypeEnum
        Get
            Return Me.ticketMediaTypeField
        End Get
        Set(ByVal value As TicketMediaTypeEnum)
            Me.ticketMediaTypeField = value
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

    ''' <summary>
    ''' Wrapper in the catalog namespace, Attribute children in the common namespace.
    ''' </summary>
    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set(ByVal value As Attribute())
            Me.attributesField = value
        End Set
    End Property

    Public Property PrintMaskUsage() As PrintMaskUsageEnum
        Get
            Return Me.printMaskUsageField
        End Get
        Set(ByVal value As PrintMaskUsageEnum)
            Me.printMaskUsageField = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a key object with a value object as two child elements; neither key class overrides
''' Equals, so code searching an array of these has to compare key properties itself, not key
''' references.
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
Public Class PrintMaskMapItem

    Private keyField As PrintMaskMapItemKey

    Private valueField As PrintMaskMapItemValue

    Public Property Key() As PrintMaskMapItemKey
        Get
            Return Me.keyField
        End Get
        Set(ByVal value As PrintMaskMapItemKey)
            Me.keyField = value
        End Set
    End Property

    Public Property Value() As PrintMaskMapItemValue
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As PrintMaskMapItemValue)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps a single AdditionalProductItem so it can serve as the value half of a map entry.
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<DebuggerStepThrough()> _
Public Class AdditionalProductItemMapItemValue

    Private additionalProductItemField As AdditionalProductItem

    Public Property AdditionalProductItem() As AdditionalProductItem
        Get
            Return Me.additionalProductItemField
        End Get
        Set(ByVal value As AdditionalProductItem)
            Me.additionalProductItemField = value
        End Set
    End Property
End Class

''' <summary>
''' Key of two category id strings; as in the other key classes, no equality override exists, so
''' matches must compare both strings.
''' </summary>
<Serializable()> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class AdditionalProductItemMapItemKey

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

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
End Class

''' <summary>
''' Key/value pair linking consumer and price category ids to an AdditionalProductItem.
''' </summary>
<Serializable()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
Public Class AdditionalProductItemMapItem

    Private keyField As AdditionalProductItemMapItemKey

    Private valueField As AdditionalProductItemMapItemValue

    Public Property Key() As AdditionalProductItemMapItemKey
        Get
            Return Me.keyField
        End Get
        Set(ByVal value As AdditionalProductItemMapItemKey)
            Me.keyField = value
        End Set
    End Property

    Public Property Value() As AdditionalProductItemMapItemValue
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As AdditionalProductItemMapItemValue)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Minimum and maximum prices as Money references; either can be Nothing and is then omitted, and
''' no check orders the two.
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
Public Class VariablePriceInput

    Private variablePriceMinField As Money

    Private variablePriceMaxField As Money

    Public Property VariablePriceMin() As Money
        Get
            Return Me.variablePriceMinField
        End Get
        Set(ByVal value As Money)
            Me.variablePriceMinField = value
        End Set
    End Property

    Public Property VariablePriceMax() As Money
        Get
            Return Me.variablePriceMaxField
        End Get
        Set(ByVal value As Money)
            Me.variablePriceMaxField = value
        End Set
    End Property
End Class

''' <summary>
''' The property name Attribute and its type both refer to the imported LorvaNor.Common.Attribute
''' alias.
''' </summary>
<Serializable()> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
Public Class AttributeMapItemValue

    Private attributeField As Attribute

    Public Property Attribute() As Attribute
        Get
            Return Me.attributeField
        End Get
        Set(ByVal value As Attribute)
            Me.attributeField = value
        End Set
    End Property
End Class

''' <summary>
''' Same two-string key shape as AdditionalProductItemMapItemKey, but a separate type, so the two
''' cannot be used interchangeably.
''' </summary>
<Serializable()> _
<DebuggerStepThrough()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
Public Class AttributeMapItemKey

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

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
End Class

''' <summary>
''' Pairs an AttributeMapItemKey with its AttributeMapItemValue; Product.Attributes holds an array
''' of these.
''' </summary>
<Serializable()> _
<DesignerCategory("code")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DebuggerStepThrough()> _
Public Class AttributeMapItem

    Private keyField As AttributeMapItemKey

    Private valueField As AttributeMapItemValue

    Public Property Key() As AttributeMapItemKey
        Get
            Return Me.keyField
        End Get
        Set(ByVal value As AttributeMapItemKey)
            Me.keyField = value
        End Set
    End Property

    Public Property Value() As AttributeMapItemValue
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As AttributeMapItemValue)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Chooses a calculation rule for one consumer/price category combination; Product holds an array
''' of these.
''' </summary>
<Serializable()> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<DesignerCategory("code")> _
<DebuggerStepThrough()> _
Public Class CalculationSetting

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

    Private calculationRuleField As CalculationCodeEnum

    Private calculationRuleFieldSpecified As Boolean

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

    Public Property CalculationRule() As CalculationCodeEnum
        Get
            Return Me.calculationRuleField
        End Get
        Set(ByVal value As CalculationCodeEnum)
            Me.calculationRuleField = value
        End Set
    End Property

    ''' <summary>
    ''' CalculationRule is written only while this is True; an entry read without a rule keeps this
    ''' False and the rule at the enum's zero value.
    ''' </summary>
    <XmlIgnore()> _
    Public Property CalculationRuleSpecified() As Boolean
        Get
            Return Me.calculationRuleFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.calculationRuleFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' MustInherit, so XmlSerializer can only build one of the four XmlInclude'd subtypes, chosen by
''' xsi:type on read and written as xsi:type on output; a new subtype needs its own XmlInclude here
''' or it cannot be serialized as a Product.
''' </summary>
<Serializable()> _
<XmlInclude(GetType(TicketProduct))> _
<XmlInclude(GetType(MerchandizeProduct))> _
<DebuggerStepThrough()> _
<XmlInclude(GetType(PackageProduct))> _
<DesignerCategory("code")> _
<XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<XmlInclude(GetType(ValidationProduct))> _
Public MustInherit Class Product

    Private idField As String

    Private nameField As LocalizedText()

    Private descriptionField As LocalizedText()

    ''' <summary>
    ''' Booleans IsAdditionalProductOnly and AutomaticReceipt have no Specified flag, so both are
    ''' always written, as false when unset.
    ''' </summary>
    Private isAdditionalProductOnlyField As Boolean

    Private accountNumberField As String

    Private taxRateIdField As String

    Private automaticReceiptField As Boolean

    Private productCategoryIdField As String

    ''' <summary>
    ''' Category ids as bare strings; each is written as a CategoryId element in the common
    ''' namespace inside a ConsumerCategoryIds wrapper.
    ''' </summary>
    Private consumerCategoryIdsField As String()

    Private priceCategoryIdsField As String()

    Private calculationSettingsField As CalculationSetting()

    ''' <summary>
    ''' Unlike the other classes, which hold plain Attribute arrays, Product holds key/value entries
    ''' so attributes can differ per consumer and price category.
    ''' </summary>
    Private attributesField As AttributeMapItem()

    ''' <summary>
    ''' Written without a wrapper (see the PriceMaps property), so each map becomes its own sibling
    ''' PriceMaps element.
    ''' </summary>
    Private priceMapsField As PriceMap()

    Private sortOrderField As ULong

    Private sortOrderFieldSpecified As Boolean

    Private natureField As ProductNatureEnum

    Private natureFieldSpecified As Boolean

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As LocalizedText())
            Me.nameField = value
        End Set
    End Property

    <XmlArrayItem(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As LocalizedText())
            Me.descriptionField = value
        End Set
    End Property

    Public Property IsAdditionalProductOnly() As Boolean
        Get
            Return Me.isAdditionalProductOnlyField
        End Get
        Set(ByVal value As Boolean)
            Me.isAdditionalProductOnlyField = value
        End Set
    End Property

    Public Property AccountNumber() As String
        Get
            Return Me.accountNumberField
        End Get
        Set(ByVal value As String)
            Me.accountNumberField = value
        End Set
    End Property

    Public Property TaxRateId() As String
        Get
            Return Me.taxRateIdField
        End Get
        Set(ByVal value As String)
            Me.taxRateIdField = value
        End Set
    End Property

    Public Property AutomaticReceipt() As Boolean
        Get
            Return Me.automaticReceiptField
        End Get
        Set(ByVal value As Boolean)
            Me.automaticReceiptField = value
        End Set
    End Property

    Public Property ProductCategoryId() As String
        Get
            Return Me.productCategoryIdField
        End Get
        Set(ByVal value As String)
            Me.productCategoryIdField = value
        End Set
    End Property

    <XmlArrayItem("CategoryId", Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property ConsumerCategoryIds() As String()
        Get
            Return Me.consumerCategoryIdsField
        End Get
        Set(ByVal value As String())
            Me.consumerCategoryIdsField = value
        End Set
    End Property

    <XmlArrayItem("CategoryId", Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property PriceCategoryIds() As String()
        Get
            Return Me.priceCategoryIdsField
        End Get
        Set(ByVal value As String())
            Me.priceCategoryIdsField = value
        End Set
    End Property

    ''' <summary>
    ''' Entries are written as PriceCalculationSetting elements, not under the class name
    ''' CalculationSetting, inside a CalculationSettings wrapper.
    ''' </summary>
    <XmlArrayItem("PriceCalculationSetting", IsNullable:=False)> _
    Public Property CalculationSettings() As CalculationSetting()
        Get
            Return Me.calculationSettingsField
        End Get
        Set(ByVal value As CalculationSetting())
            Me.calculationSettingsField = value
        End Set
    End Property

    <XmlArrayItem(IsNullable:=False)> _
    Public Property Attributes() As AttributeMapItem()
        Get
            Return Me.attributesField
        End Get
        Set(ByVal value As AttributeMapItem())
            Me.attributesField = value
        End Set
    End Property

    ''' <summary>
    ''' Because XmlElement is used on an array, two maps give two consecutive PriceMaps elements
    ''' directly under the product.
    ''' </summary>
    <XmlElement("PriceMaps")> _
    Public Property PriceMaps() As PriceMap()
        Get
            Return Me.priceMapsField
        End Get
        Set(ByVal value As PriceMap())
            Me.priceMapsField = value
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

    ''' <summary>
    ''' SortOrder is written only when this is True; otherwise it is left out and reads back as 0.
    ''' </summary>
    <XmlIgnore()> _
    Public Property SortOrderSpecified() As Boolean
        Get
            Return Me.sortOrderFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.sortOrderFieldSpecified = value
        End Set
    End Property

    Public Property Nature() As ProductNatureEnum
        Get
            Return Me.natureField
        End Get
        Set(ByVal value As ProductNatureEnum)
            Me.natureField = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for Nature: only written with this True, and an unspecified product reads back
    ''' with the enum's zero value.
    ''' </summary>
    <XmlIgnore()> _
    Public Property NatureSpecified() As Boolean
        Get
            Return Me.natureFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.natureFieldSpecified = value
        End Set
    End Property
End Class
