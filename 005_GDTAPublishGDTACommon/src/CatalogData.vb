' Models catalog products and the mappings around them as XML-serializable classes. PriceMap links
' categories to price lists. MerchandizeProduct extends Product with issue limits, a variable
' price range and additional product items. PackageProduct, TicketProduct and ValidationProduct
' build on it, and ValidationProduct derives from TicketProduct. Lookup-style data such as
' additional items and print masks is kept as arrays of key/value item objects, which
' XmlSerializer handles as plain lists, so finding an entry means scanning the array and comparing
' key fields. The XmlInclude attributes let a property typed as a base class carry a derived
' product, which XmlSerializer marks with xsi:type.
Imports System.Security.Cryptography
Imports System.Xml.Serialization

''' <summary>
''' Links one consumer category and one price category to a set of price list ids and a calculation
''' mode. The ids are plain strings, and nothing in the class checks that they exist or that the
''' list is non-empty.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PriceMap

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

    ''' <summary>
    ''' The XmlElement attribute on the property writes each id as its own repeated PriceListId
    ''' element directly inside PriceMap, with no wrapping element. A Nothing or empty array writes
    ''' no PriceListId element at all.
    ''' </summary>
    Private priceListIdField() As String

    ''' <summary>
    ''' Mode has no Specified companion, so it is always written, and reading XML without it leaves
    ''' the enum at its zero value.
    ''' </summary>
    Private modeField As CalculationModeEnum

    Public Property ConsumerCategoryId() As String
        Get
            Return Me.consumerCategoryIdField
        End Get
        Set(value As String)
            Me.consumerCategoryIdField = value
        End Set
    End Property

    Public Property PriceCategoryId() As String
        Get
            Return Me.priceCategoryIdField
        End Get
        Set(value As String)
            Me.priceCategoryIdField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("PriceListId")> _
    Public Property PriceListId() As String()
        Get
            Return Me.priceListIdField
        End Get
        Set(value As String())
            Me.priceListIdField = value
        End Set
    End Property

    Public Property Mode() As CalculationModeEnum
        Get
            Return Me.modeField
        End Get
        Set(value As CalculationModeEnum)
            Me.modeField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class


''' <summary>
''' Ware, wie sie das GDTA-Schema abbildet.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog"), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(PackageProduct)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(ValidationProduct)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TicketProduct))> _
Public Class MerchandizeProduct
    Inherits Product

    ''' <summary>
    ''' ContactRequired is a plain Boolean with no DefaultValue attribute, so XmlSerializer writes
    ''' it on every serialization, False included.
    ''' </summary>
    Private contactRequiredField As Boolean

    ''' <summary>
    ''' Nothing means no variable price range is stored for the product. When set, it carries a
    ''' minimum and a maximum Money value.
    ''' </summary>
    Private variablePriceInputField As VariablePriceInput

    ''' <summary>
    ''' Each issue limit is paired with a Specified flag. XmlSerializer writes MaxIssueQuantity only
    ''' when MaxIssueQuantitySpecified is True, and it sets the flag when it reads the element. This
    ''' is the only way to tell an absent limit from a stored 0.
    ''' </summary>
    Private maxIssueQuantityField As ULong

    Private maxIssueQuantityFieldSpecified As Boolean

    Private minIssueQuantityField As ULong

    Private minIssueQuantityFieldSpecified As Boolean

    ''' <summary>
    ''' Stores only an id string. Nothing in this class resolves or checks it.
    ''' </summary>
    Private issueValidityPeriodIdField As String

    Private additionalProductItemsField() As AdditionalProductItemMapItem

    Public Property ContactRequired() As Boolean
        Get
            Return Me.contactRequiredField
        End Get
        Set(value As Boolean)
            Me.contactRequiredField = value
        End Set
    End Property

    Public Property VariablePriceInput() As VariablePriceInput
        Get
            Return Me.variablePriceInputField
        End Get
        Set(value As VariablePriceInput)
            Me.variablePriceInputField = value
        End Set
    End Property

    Public Property MaxIssueQuantity() As ULong
        Get
            Return Me.maxIssueQuantityField
        End Get
        Set(value As ULong)
            Me.maxIssueQuantityField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML. For example, setting MaxIssueQuantity to 10
    ''' while leaving this False serializes no MaxIssueQuantity element, so the 10 is lost in the
    ''' output.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MaxIssueQuantitySpecified() As Boolean
        Get
            Return Me.maxIssueQuantityFieldSpecified
        End Get
        Set(value As Boolean)
            Me.maxIssueQuantityFieldSpecified = value
        End Set
    End Property

    Public Property MinIssueQuantity() As ULong
        Get
            Return Me.minIssueQuantityField
        End Get
        Set(value As ULong)
            Me.minIssueQuantityField = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern as MaxIssueQuantitySpecified. After reading XML without a
    ''' MinIssueQuantity element, this stays False and MinIssueQuantity reads 0.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MinIssueQuantitySpecified() As Boolean
        Get
            Return Me.minIssueQuantityFieldSpecified
        End Get
        Set(value As Boolean)
            Me.minIssueQuantityFieldSpecified = value
        End Set
    End Property

    Public Property IssueValidityPeriodId() As String
        Get
            Return Me.issueValidityPeriodIdField
        End Get
        Set(value As String)
            Me.issueValidityPeriodIdField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlArrayItem places the entries in one AdditionalProductItems wrapper element with one child
    ''' per entry. IsNullable False means a Nothing entry in the array is left out instead of being
    ''' written as a nil element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property AdditionalProductItems() As AdditionalProductItemMapItem()
        Get
            Return Me.additionalProductItemsField
        End Get
        Set(value As AdditionalProductItemMapItem())
            Me.additionalProductItemsField = value
        End Set
    End Property

    ''' <summary>
    ''' Konstruktor zur direkten Angabe der Id
    ''' </summary>
    Public Sub New(Id As String)
        ' Assigns the Id inherited from Product, so a product can be created from its id alone.
        ' Every other field keeps its type default, including both Specified flags, which start
        ' False.
        Me.Id = Id
    End Sub

    ''' <summary>
    ''' Nichtfunktionaler Konstruktor
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' Holds the lower and upper Money bounds for a variable price. Both are references that stay
''' Nothing until set. The class does not check that the minimum is below the maximum or that both
''' use the same currency.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class VariablePriceInput

    Private variablePriceMinField As Money

    Private variablePriceMaxField As Money

    Public Property VariablePriceMin() As Money
        Get
            Return Me.variablePriceMinField
        End Get
        Set(value As Money)
            Me.variablePriceMinField = value
        End Set
    End Property

    Public Property VariablePriceMax() As Money
        Get
            Return Me.variablePriceMaxField
        End Get
        Set(value As Money)
            Me.variablePriceMaxField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Betrag in Währung
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class Money

    ''' <summary>
    ''' Decimal keeps the amount exact in base ten: 0.10 plus 0.20 gives exactly 0.30 with no binary
    ''' rounding. The class stores no scale or rounding rule of its own.
    ''' </summary>
    Private amountField As Decimal

    ''' <summary>
    ''' Each amount carries its own currency code, and no member here converts between currencies.
    ''' </summary>
    Private currencyCodeField As CurrencyCodeEnum

    Public Property Amount() As Decimal
        Get
            Return Me.amountField
        End Get
        Set(value As Decimal)
            Me.amountField = value
        End Set
    End Property

    Public Property CurrencyCode() As CurrencyCodeEnum
        Get
            Return Me.currencyCodeField
        End Get
        Set(value As CurrencyCodeEnum)
            Me.currencyCodeField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Mapping Wert der Eigenprodukte / Verbindungsprodukte / Zusatzprodukte nach Kategorien
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class AdditionalProductItemMapItem

    ''' <summary>
    ''' One entry pairs a key made of a consumer and price category with the value holding the
    ''' additional item for that combination. The array that holds these entries does not stop two
    ''' entries from having equal keys.
    ''' </summary>
    Private keyField As AdditionalProductItemMapItemKey

    Private valueField As AdditionalProductItemMapItemValue

    Public Property Key() As AdditionalProductItemMapItemKey
        Get
            Return Me.keyField
        End Get
        Set(value As AdditionalProductItemMapItemKey)
            Me.keyField = value
        End Set
    End Property

    Public Property Value() As AdditionalProductItemMapItemValue
        Get
            Return Me.valueField
        End Get
        Set(value As AdditionalProductItemMapItemValue)
            Me.valueField = value
        End Set
    End Property

    ''' <summary>
    ''' Konstruktor zur direkten Angabe von Key und Wert
    ''' </summary>
    ''' <param name="Value">Wert zum Key</param>
    Public Sub New(ConsumerCategoryId As String, PriceCategoryId As String, Value As AdditionalProductItemMapItemValue)

        ' Builds the key from the two category ids through the key's two-argument constructor. The
        ' Value argument is stored as a reference, so later changes to that object show through
        ' this entry.
        Me.Key = New AdditionalProductItemMapItemKey(ConsumerCategoryId, PriceCategoryId)
        Me.Value = Value

    End Sub

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to create the object before filling
    ''' it. Key and Value stay Nothing until set.
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' Key des Einzelwertes bzw. Paares
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class AdditionalProductItemMapItemKey

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

    Public Property ConsumerCategoryId() As String
        Get
            Return Me.consumerCategoryIdField
        End Get
        Set(value As String)
            Me.consumerCategoryIdField = value
        End Set
    End Property

    Public Property PriceCategoryId() As String
        Get
            Return Me.priceCategoryIdField
        End Get
        Set(value As String)
            Me.priceCategoryIdField = value
        End Set
    End Property

    Public Sub New(ConsumerCategoryId As String, PriceCategoryId As String)

        ' Writes the backing fields directly instead of going through the properties. The result
        ' is the same, because the setters do nothing but store the value.
        Me.consumerCategoryIdField = ConsumerCategoryId
        Me.priceCategoryIdField = PriceCategoryId

    End Sub

    ''' <summary>
    ''' Used by XmlSerializer. Both ids stay Nothing until the XML fills them.
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' Wert zum Key eines Zusatzartikels / Eigenproduktes / Verbindungsproduktes
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class AdditionalProductItemMapItemValue

    ''' <summary>
    ''' Wraps a single AdditionalProductItem, which stays Nothing until set. An empty Value element
    ''' therefore deserializes to a wrapper with no item.
    ''' </summary>
    Private additionalProductItemField As AdditionalProductItem

    Public Property AdditionalProductItem() As AdditionalProductItem
        Get
            Return Me.additionalProductItemField
        End Get
        Set(value As AdditionalProductItem)
            Me.additionalProductItemField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Struktur eines Wertes eines Zusatzartikels / Eigenproduktes / Verbindungsproduktes
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class AdditionalProductItem

    Private productIdField As String

    ''' <summary>
    ''' Quantity is unsigned and has no Specified flag, so it is always written and 0 is a stored
    ''' value like any other.
    ''' </summary>
    Private quantityField As ULong

    Private usageTypeField As AdditionalProductUsageEnum

    Private issueOnSameTicketField As Boolean

    Private consumerCategoryIdsField() As String

    Private attributesField() As Attribute

    Private printMaskMapField() As PrintMaskMapItem

    ''' <summary>
    ''' Standardmäßig: Nein
    ''' </summary>
    Public Sub New()
        ' Sets the value the Boolean field would already have, so a new item explicitly starts
        ' with issuing on the same ticket turned off. XmlSerializer also runs this constructor
        ' before reading, so XML without an IssueOnSameTicket element yields False.
        Me.IssueOnSameTicket = False
    End Sub

    Public Property ProductId() As String
        Get
            Return Me.productIdField
        End Get
        Set(value As String)
            Me.productIdField = value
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

    Public Property UsageType() As AdditionalProductUsageEnum
        Get
            Return Me.usageTypeField
        End Get
        Set(value As AdditionalProductUsageEnum)
            Me.usageTypeField = value
        End Set
    End Property

    Public Property IssueOnSameTicket() As Boolean
        Get
            Return Me.issueOnSameTicketField
        End Get
        Set(value As Boolean)
            Me.issueOnSameTicketField = value
        End Set
    End Property

    ''' <summary>
    ''' Each id is written as a CategoryId element in the common namespace, inside a
    ''' ConsumerCategoryIds wrapper in the catalog namespace. Nothing entries are left out, and a
    ''' Nothing array writes no wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CategoryId", [Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property ConsumerCategoryIds() As String()
        Get
            Return Me.consumerCategoryIdsField
        End Get
        Set(value As String())
            Me.consumerCategoryIdsField = value
        End Set
    End Property

    ''' <summary>
    ''' Items are written in the common namespace, while the Attributes wrapper stays in the catalog
    ''' namespace of this class.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set(value As Attribute())
            Me.attributesField = value
        End Set
    End Property

    ''' <summary>
    ''' This print mask mapping belongs to the added item and uses the same PrintMaskMapItem type as
    ''' TicketProduct.PrintMaskMap.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property PrintMaskMap() As PrintMaskMapItem()
        Get
            Return Me.printMaskMapField
        End Get
        Set(value As PrintMaskMapItem())
            Me.printMaskMapField = value
        End Set
    End Property
End Class

''' <summary>
''' Mapping Druckmaske zu Medium und Eigenschaften der Ware
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PrintMaskMapItem

    ''' <summary>
    ''' Pairs a key describing when a mapping applies with a value naming the print mask and ticket
    ''' medium. The array holding these items has no lookup of its own, so selecting one means
    ''' comparing the key's fields.
    ''' </summary>
    Private keyField As PrintMaskMapItemKey

    Private valueField As PrintMaskMapItemValue

    Public Property Key() As PrintMaskMapItemKey
        Get
            Return Me.keyField
        End Get
        Set(value As PrintMaskMapItemKey)
            Me.keyField = value
        End Set
    End Property

    Public Property Value() As PrintMaskMapItemValue
        Get
            Return Me.valueField
        End Get
        Set(value As PrintMaskMapItemValue)
            Me.valueField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
'''  Key zur Zuweisung zur Druckmaske
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PrintMaskMapItemKey

    ''' <summary>
    ''' Five fields make up the key: media type, consumer category, price category, attributes and
    ''' print mask usage. The class overrides neither Equals nor GetHashCode, so two keys with
    ''' identical contents still compare as different objects.
    ''' </summary>
    Private ticketMediaTypeField As TicketMediaTypeEnum

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

    Private attributesField() As Attribute

    ''' <summary>
    ''' The enum has no Specified flag, so it is always written, and a missing element reads back as
    ''' the enum's zero value.
    ''' </summary>
    Private printMaskUsageField As PrintMaskUsageEnum

    Public Property TicketMediaType() As TicketMediaTypeEnum
        Get
            Return Me.ticketMediaTypeField
        End Get
        Set(value As TicketMediaTypeEnum)
            Me.ticketMediaTypeField = value
        End Set
    End Property

    Public Property ConsumerCategoryId() As String
        Get
            Return Me.consumerCategoryIdField
        End Get
        Set(value As String)
            Me.consumerCategoryIdField = value
        End Set
    End Property

    Public Property PriceCategoryId() As String
        Get
            Return Me.priceCategoryIdField
        End Get
        Set(value As String)
            Me.priceCategoryIdField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set(value As Attribute())
            Me.attributesField = value
        End Set
    End Property

    Public Property PrintMaskUsage() As PrintMaskUsageEnum
        Get
            Return Me.printMaskUsageField
        End Get
        Set(value As PrintMaskUsageEnum)
            Me.printMaskUsageField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
'''  Wert zum Key zur Zuweisung zur Druckmaske
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PrintMaskMapItemValue

    ''' <summary>
    ''' Both ids are plain strings, and neither is checked here against existing masks or media.
    ''' </summary>
    Private printMaskIdField As String

    Private ticketMediaIdField As String

    Public Property PrintMaskId() As String
        Get
            Return Me.printMaskIdField
        End Get
        Set(value As String)
            Me.printMaskIdField = value
        End Set
    End Property

    Public Property TicketMediaId() As String
        Get
            Return Me.ticketMediaIdField
        End Get
        Set(value As String)
            Me.ticketMediaIdField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Paket
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PackageProduct
    Inherits MerchandizeProduct

    ''' <summary>
    ''' MinItemQuantity follows the Specified pattern. It is written only when
    ''' MinItemQuantitySpecified is True, so a package can leave the minimum out entirely instead of
    ''' stating 0.
    ''' </summary>
    Private minItemQuantityField As ULong

    Private minItemQuantityFieldSpecified As Boolean

    Private packageItemsField() As PackageItem

    Public Property MinItemQuantity() As ULong
        Get
            Return Me.minItemQuantityField
        End Get
        Set(value As ULong)
            Me.minItemQuantityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MinItemQuantitySpecified() As Boolean
        Get
            Return Me.minItemQuantityFieldSpecified
        End Get
        Set(value As Boolean)
            Me.minItemQuantityFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Written as one PackageItems wrapper with one child per item. Nothing items are skipped, and
    ''' a Nothing array writes no wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property PackageItems() As PackageItem()
        Get
            Return Me.packageItemsField
        End Get
        Set(value As PackageItem())
            Me.packageItemsField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Paketartikel, Enthaltensein des Produktes
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PackageItem

    ''' <summary>
    ''' A package item can hold both a fixed Quantity and a VariablePackageItem range at the same
    ''' time. Nothing in this class decides between them or checks that ProductId refers to a real
    ''' product.
    ''' </summary>
    Private productIdField As String

    Private quantityField As ULong

    Private variablePackageItemField As VariableQuantityInput

    Private consumerCategoryIdField As String

    Private attributesField() As Attribute

    Public Property ProductId() As String
        Get
            Return Me.productIdField
        End Get
        Set(value As String)
            Me.productIdField = value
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

    Public Property VariablePackageItem() As VariableQuantityInput
        Get
            Return Me.variablePackageItemField
        End Get
        Set(value As VariableQuantityInput)
            Me.variablePackageItemField = value
        End Set
    End Property

    Public Property ConsumerCategoryId() As String
        Get
            Return Me.consumerCategoryIdField
        End Get
        Set(value As String)
            Me.consumerCategoryIdField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set(value As Attribute())
            Me.attributesField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class VariableQuantityInput

    ''' <summary>
    ''' Each bound is optional through its Specified flag, so a range can be open at either end. For
    ''' example, MinQuantity 2 with MinQuantitySpecified True and MaxQuantitySpecified False writes
    ''' only the lower bound.
    ''' </summary>
    Private minQuantityField As ULong

    Private minQuantityFieldSpecified As Boolean

    Private maxQuantityField As ULong

    Private maxQuantityFieldSpecified As Boolean

    Public Property MinQuantity() As ULong
        Get
            Return Me.minQuantityField
        End Get
        Set(value As ULong)
            Me.minQuantityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MinQuantitySpecified() As Boolean
        Get
            Return Me.minQuantityFieldSpecified
        End Get
        Set(value As Boolean)
            Me.minQuantityFieldSpecified = value
        End Set
    End Property

    Public Property MaxQuantity() As ULong
        Get
            Return Me.maxQuantityField
        End Get
        Set(value As ULong)
            Me.maxQuantityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MaxQuantitySpecified() As Boolean
        Get
            Return Me.maxQuantityFieldSpecified
        End Get
        Set(value As Boolean)
            Me.maxQuantityFieldSpecified = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog"), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(ValidationProduct))> _
Public Class TicketProduct
    Inherits MerchandizeProduct

    ''' <summary>
    ''' The defaults for these flags come from the constructors, not from field initializers.
    ''' </summary>
    Private codingField As Boolean

    Private printingField As Boolean

    Private photoRequiredField As NoOptionalMandatoryEnum

    Private depotPossibleField As Boolean

    ''' <summary>
    ''' Neither constructor sets PredatingPossible, so it starts False.
    ''' </summary>
    Private predatingPossibleField As Boolean

    Private defaultTicketMediaIdField As String

    Private validityCategoryIdField As String

    Private printMaskMapField() As PrintMaskMapItem

    ''' <summary>
    ''' Coding and Printing start True to match their DefaultValue attributes. XmlSerializer runs
    ''' this constructor before reading, so an element it left out for equalling the default comes
    ''' back True. PhotoRequired starts at no and DepotPossible at False. The call to MyBase.New
    ''' leaves the MerchandizeProduct fields at their defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.codingField = True
        Me.printingField = True
        Me.photoRequiredField = NoOptionalMandatoryEnum.no
        Me.depotPossibleField = False
    End Sub

    ''' <summary>
    ''' With DefaultValue(True), XmlSerializer writes Coding only when it is False. A True value
    ''' produces no element and depends on the constructor to restore it on read.
    ''' </summary>
    <System.ComponentModel.DefaultValueAttribute(True)> _
    Public Property Coding() As Boolean
        Get
            Return Me.codingField
        End Get
        Set(value As Boolean)
            Me.codingField = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rule as Coding: only False is written, and a missing element reads as True.
    ''' </summary>
    <System.ComponentModel.DefaultValueAttribute(True)> _
    Public Property Printing() As Boolean
        Get
            Return Me.printingField
        End Get
        Set(value As Boolean)
            Me.printingField = value
        End Set
    End Property

    Public Property PhotoRequired() As NoOptionalMandatoryEnum
        Get
            Return Me.photoRequiredField
        End Get
        Set(value As NoOptionalMandatoryEnum)
            Me.photoRequiredField = value
        End Set
    End Property

    Public Property DepotPossible() As Boolean
        Get
            Return Me.depotPossibleField
        End Get
        Set(value As Boolean)
            Me.depotPossibleField = value
        End Set
    End Property

    Public Property PredatingPossible() As Boolean
        Get
            Return Me.predatingPossibleField
        End Get
        Set(value As Boolean)
            Me.predatingPossibleField = value
        End Set
    End Property

    Public Property DefaultTicketMediaId() As String
        Get
            Return Me.defaultTicketMediaIdField
        End Get
        Set(value As String)
            Me.defaultTicketMediaIdField = value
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

    ''' <summary>
    ''' Maps media type, categories, attributes and usage to a print mask and ticket medium for this
    ''' product. It has the same wrapping and Nothing-skipping rules as the other array properties.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property PrintMaskMap() As PrintMaskMapItem()
        Get
            Return Me.printMaskMapField
        End Get
        Set(value As PrintMaskMapItem())
            Me.printMaskMapField = value
        End Set
    End Property

    ''' <summary>
    ''' Konstruktor zur direkten Angabe der Id
    ''' </summary>
    Public Sub New(Id As String)
        ' Goes through MerchandizeProduct(Id) to assign the inherited Id, then sets Coding and
        ' Printing to True, so products built this way also round-trip through the DefaultValue
        ' omission.
        MyBase.New(Id)
        Me.codingField = True
        Me.printingField = True
    End Sub

End Class

''' <summary>
''' Extends TicketProduct with a validation code, an optional type and value, and a provider. The
''' XmlInclude attributes on TicketProduct and MerchandizeProduct let it appear where those base
''' types are expected.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class ValidationProduct
    Inherits TicketProduct

    Private validationCodeField As String

    Private validationTypeField As ValidationTypeEnum

    ''' <summary>
    ''' ValidationType and ValidationValue each use a Specified flag. This keeps an unset type apart
    ''' from the enum's zero value and an unset value apart from 0.
    ''' </summary>
    Private validationTypeFieldSpecified As Boolean

    Private validationValueField As Decimal

    Private validationValueFieldSpecified As Boolean

    ''' <summary>
    ''' The provider is a reference that stays Nothing until set. In that case no ValidationProvider
    ''' element is written.
    ''' </summary>
    Private validationProviderField As ValidationProvider

    ''' <summary>
    ''' The implicit MyBase.New call runs the TicketProduct constructor, so Coding and Printing also
    ''' start True here.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property ValidationCode() As String
        Get
            Return Me.validationCodeField
        End Get
        Set(value As String)
            Me.validationCodeField = value
        End Set
    End Property

    Public Property ValidationType() As ValidationTypeEnum
        Get
            Return Me.validationTypeField
        End Get
        Set(value As ValidationTypeEnum)
            Me.validationTypeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ValidationTypeSpecified() As Boolean
        Get
            Return Me.validationTypeFieldSpecified
        End Get
        Set(value As Boolean)
            Me.validationTypeFieldSpecified = value
        End Set
    End Property

    Public Property ValidationValue() As Decimal
        Get
            Return Me.validationValueField
        End Get
        Set(value As Decimal)
            Me.validationValueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ValidationValueSpecified() As Boolean
        Get
            Return Me.validationValueFieldSpecified
        End Get
        Set(value As Boolean)
            Me.validationValueFieldSpecified = value
        End Set
    End Property

    Public Property ValidationProvider() As ValidationProvider
        Get
            Return Me.validationProviderField
        End Get
        Set(value As ValidationProvider)
            Me.validationProviderField = value
        End Set
    End Property

End Class

''' <summary>
''' Describes a validation provider by an id, a name and an additional name. All three are plain
''' strings with no checks.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class ValidationProvider

    Private idField As String

    Private nameField As String

    Private additionalNameField As String

    Public Sub New()

    End Sub

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(value As String)
            Me.idField = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property AdditionalName() As String
        Get
            Return Me.additionalNameField
        End Get
        Set(value As String)
            Me.additionalNameField = value
        End Set
    End Property

End Class
