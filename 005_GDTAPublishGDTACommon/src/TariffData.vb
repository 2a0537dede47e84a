''' <summary>
''' Preisliste mit ihren Preislisteneinträgen
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PriceList

    ''' <summary>
    ''' Id is a plain string. Nothing in PriceList checks that it is unique or that it matches
    ''' PriceMap.PriceListId entries.
    ''' </summary>
    Private idField As String

    ''' <summary>
    ''' Name holds LocalizedText entries inside a Name wrapper element, with the items written in
    ''' the common namespace and Nothing entries skipped.
    ''' </summary>
    Private nameField() As LocalizedText

    ''' <summary>
    ''' Start and end dates are each optional through a Specified flag. With both flags False, the
    ''' XML carries no validity window and the Date fields keep Date.MinValue. These dates have no
    ''' DataType, so they are written as full date-time values including the time of day, unlike
    ''' TaxRateItem.ValidFrom.
    ''' </summary>
    Private validityStartDateField As Date

    Private validityStartDateFieldSpecified As Boolean

    Private validityEndDateField As Date

    Private validityEndDateFieldSpecified As Boolean

    Private isTemplateField As Boolean

    Private typeField As PriceTypeEnum

    Private priceListItemField() As PriceListItem

    Private groupIdField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(value As LocalizedText())
            Me.nameField = value
        End Set
    End Property

    Public Property ValidityStartDate() As Date
        Get
            Return Me.validityStartDateField
        End Get
        Set(value As Date)
            Me.validityStartDateField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag out of the XML. Assigning ValidityStartDate alone is not enough for
    ''' it to be written; this flag must also be True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ValidityStartDateSpecified() As Boolean
        Get
            Return Me.validityStartDateFieldSpecified
        End Get
        Set(value As Boolean)
            Me.validityStartDateFieldSpecified = value
        End Set
    End Property

    Public Property ValidityEndDate() As Date
        Get
            Return Me.validityEndDateField
        End Get
        Set(value As Date)
            Me.validityEndDateField = value
        End Set
    End Property

    ''' <summary>
    ''' Works like ValidityStartDateSpecified. On read, the flag becomes True only when the XML
    ''' contains a ValidityEndDate element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ValidityEndDateSpecified() As Boolean
        Get
            Return Me.validityEndDateFieldSpecified
        End Get
        Set(value As Boolean)
            Me.validityEndDateFieldSpecified = value
        End Set
    End Property

    Public Property IsTemplate() As Boolean
        Get
            Return Me.isTemplateField
        End Get
        Set(value As Boolean)
            Me.isTemplateField = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets escape Type, a reserved word in VB. The XML element is still named Type.
    ''' </summary>
    Public Property [Type]() As PriceTypeEnum
        Get
            Return Me.typeField
        End Get
        Set(value As PriceTypeEnum)
            Me.typeField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement makes each entry a repeated PriceListItem element directly inside the list, with
    ''' no wrapper, unlike Name.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("PriceListItem")> _
    Public Property PriceListItem() As PriceListItem()
        Get
            Return Me.priceListItemField
        End Get
        Set(value As PriceListItem())
            Me.priceListItemField = value
        End Set
    End Property

    Public Property GroupId() As String
        Get
            Return Me.groupIdField
        End Get
        Set(value As String)
            Me.groupIdField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
'''  Ein Preislisteneintrag für Betragswerte (z.B. Tarif)
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class PriceListItem

    Private timePeriodIdField As String

    ''' <summary>
    ''' Quantity is optional through QuantitySpecified. Unless that flag is True, the element is not
    ''' written and Quantity reads as 0.
    ''' </summary>
    Private quantityField As ULong

    Private quantityFieldSpecified As Boolean

    ''' <summary>
    ''' Value, ValueUntil and IntervalStep are Value objects with a unit and no currency. Only
    ''' UnitPrice carries a currency, as Money.
    ''' </summary>
    Private valueField As Value

    ''' <summary>
    ''' Priority has no Specified flag, so it is always written and defaults to 0.
    ''' </summary>
    Private priorityField As ULong

    Private attributesField() As Attribute

    ''' <summary>
    ''' AdditionalProductItemOfId and PackageItemOfId are independent id strings. Either, both or
    ''' neither may be set, and nothing here links them to actual items.
    ''' </summary>
    Private additionalProductItemOfIdField As String

    Private packageItemOfIdField As String

    Private isTemplateField As Boolean

    Private unitPriceField As Money

    Private valueUntilField As Value

    Private intervalStepField As Value

    Public Property TimePeriodId() As String
        Get
            Return Me.timePeriodIdField
        End Get
        Set(value As String)
            Me.timePeriodIdField = value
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

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property QuantitySpecified() As Boolean
        Get
            Return Me.quantityFieldSpecified
        End Get
        Set(value As Boolean)
            Me.quantityFieldSpecified = value
        End Set
    End Property

    Public Property Value() As Value
        Get
            Return Me.valueField
        End Get
        Set(value As Value)
            Me.valueField = value
        End Set
    End Property

    Public Property Priority() As ULong
        Get
            Return Me.priorityField
        End Get
        Set(value As ULong)
            Me.priorityField = value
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

    Public Property AdditionalProductItemOfId() As String
        Get
            Return Me.additionalProductItemOfIdField
        End Get
        Set(value As String)
            Me.additionalProductItemOfIdField = value
        End Set
    End Property

    Public Property PackageItemOfId() As String
        Get
            Return Me.packageItemOfIdField
        End Get
        Set(value As String)
            Me.packageItemOfIdField = value
        End Set
    End Property

    Public Property IsTemplate() As Boolean
        Get
            Return Me.isTemplateField
        End Get
        Set(value As Boolean)
            Me.isTemplateField = value
        End Set
    End Property

    Public Property UnitPrice() As Money
        Get
            Return Me.unitPriceField
        End Get
        Set(value As Money)
            Me.unitPriceField = value
        End Set
    End Property

    Public Property ValueUntil() As Value
        Get
            Return Me.valueUntilField
        End Get
        Set(value As Value)
            Me.valueUntilField = value
        End Set
    End Property

    Public Property IntervalStep() As Value
        Get
            Return Me.intervalStepField
        End Get
        Set(value As Value)
            Me.intervalStepField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Steuersatz
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class TaxRate

    Private idField As String

    Private descriptionField() As LocalizedText

    ''' <summary>
    ''' Each TaxRateItem carries its own ValidFrom, so one TaxRate can hold several percentages. The
    ''' array keeps the order it is given in, and nothing here sorts it or picks the item in force.
    ''' </summary>
    Private taxRateItemsField() As TaxRateItem

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(value As LocalizedText())
            Me.descriptionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property TaxRateItems() As TaxRateItem()
        Get
            Return Me.taxRateItemsField
        End Get
        Set(value As TaxRateItem())
            Me.taxRateItemsField = value
        End Set
    End Property

    ''' <summary>
    ''' Konstruktor zur Angabe der Id
    ''' </summary>
    Public Sub New(Id As String)
        ' Assigns Id through the property. Description and TaxRateItems stay Nothing until set.
        Me.Id = Id
    End Sub

    Public Sub New()

    End Sub

End Class
