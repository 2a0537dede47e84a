' Declares two more XML-serializable catalog classes in the same catalog namespace as the other
' catalog types. AdditionalProductItem describes a product added to another, with its quantity,
' usage type, same-ticket flag, category ids, attributes and print-mask map;
' AdditionalProductItemMapItemValue wraps one. PriceMap links a consumer/price category pair to
' one or more price list ids plus a calculation mode, and Product.PriceMaps holds these. Both
' classes only store values; the attributes alone decide the XML layout.
Imports System.Xml.Serialization
Imports System.Web.Services
Imports System.ComponentModel

Imports attribute = LorvaNor.Common.Attribute

''' <summary>
''' Holds data only; a product id string links it to the added product, and PrintMaskMap chooses
''' print masks per key.
''' </summary>
<System.Serializable()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class AdditionalProductItem
    Private productIdField As String

    Private quantityField As ULong

    Private usageTypeField As AdditionalProductUsageEnum

    Private issueOnSameTicketField As Boolean

    Private consumerCategoryIdsField() As String

    Private attributesField() As attribute

    Private printMaskMapField() As PrintMaskMapItem

    ''' <summary>
    ''' Sets IssueOnSameTicket to False, the value a new Boolean field holds anyway.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.issueOnSameTicketField = False
    End Sub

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

    Public Property UsageType() As AdditionalProductUsageEnum
        Get
            Return Me.usageTypeField
        End Get
        Set(ByVal value As AdditionalProductUsageEnum)
            Me.usageTypeField = value
        End Set
    End Property

    Public Property IssueOnSameTicket() As Boolean
        Get
            Return Me.issueOnSameTicketField
        End Get
        Set(ByVal value As Boolean)
            Me.issueOnSameTicketField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as CategoryId elements in the common namespace inside a ConsumerCategoryIds wrapper,
    ''' the same layout Product uses.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CategoryId", Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property ConsumerCategoryIds() As String()
        Get
            Return Me.consumerCategoryIdsField
        End Get
        Set(ByVal value As String())
            Me.consumerCategoryIdsField = value
        End Set
    End Property


    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Attributes() As attribute()
        Get
            Return Me.attributesField
        End Get
        Set(ByVal value As attribute())
            Me.attributesField = value
        End Set
    End Property

    ''' <summary>
    ''' Each PrintMaskMapItem pairs a lookup key with the mask and media ids to use for it.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property PrintMaskMap() As PrintMaskMapItem()
        Get
            Return Me.printMaskMapField
        End Get
        Set(ByVal value As PrintMaskMapItem())
            Me.printMaskMapField = value
        End Set
    End Property


End Class

''' <summary>
''' Assigns price lists to one consumer/price category combination and names the calculation mode
''' used with them.
''' </summary>
<System.Serializable()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")> _
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class PriceMap

    Private consumerCategoryIdField As String

    Private priceCategoryIdField As String

    Private priceListIdField() As String

    Private modeField As CalculationModeEnum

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
    ''' Written as repeated PriceListId elements with no wrapper; a map with three ids gives three
    ''' sibling PriceListId elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("PriceListId")> _
    Public Property PriceListId() As String()
        Get
            Return Me.priceListIdField
        End Get
        Set(ByVal value As String())
            Me.priceListIdField = value
        End Set
    End Property

    ''' <summary>
    ''' Enum with no Specified flag, so Mode is always written; an unset map carries the enum's zero
    ''' value.
    ''' </summary>
    Public Property Mode() As CalculationModeEnum
        Get
            Return Me.modeField
        End Get
        Set(ByVal value As CalculationModeEnum)
            Me.modeField = value
        End Set
    End Property


End Class
