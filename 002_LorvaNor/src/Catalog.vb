' Holds one catalog as a plain data object that the XML serializer reads and writes for the
' contractor service. Each public property only gets or sets its private backing field, with no
' checks and no copying. Arrays therefore pass by reference, so changing an element of a returned
' array changes the catalog itself. The attributes on the class and properties decide how the XML
' elements are named and namespaced.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' Serializable also allows runtime serializers to handle the type, and XmlType places its elements
''' in the contractor namespace. DebuggerStepThrough makes the debugger step over these simple
''' accessors.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")>  _
Public Class Catalog
	
	''' <summary>
	''' Stays Nothing until assigned, and the setter accepts Nothing or an empty string unchanged.
	''' </summary>
	Private catalogIdField As String
	
	''' <summary>
	''' All array fields start as Nothing, which is different from an empty array. Callers reading
	''' the properties should be ready for either.
	''' </summary>
	Private productsField() As Product
	
	Private priceListsField() As PriceList
	
	Private taxRatesField() As TaxRate
	
	Private printMasksField() As PrintMask
	
	Private ticketMediasField() As TicketMedia
	
	Private attributeTypesField() As AttributeType
	
	Private timePeriodsField() As TimePeriod
	
	Private consumerCategoriesField() As Category
	
	Private productCategoriesField() As Category
	
	Private validityCategoriesField() As ValidityCategory
	
	Private priceCategoriesField() As Category
	
	''' <summary>
	''' Defaults to False when neither the caller nor the XML input sets it.
	''' </summary>
	Private swissTaxCalculationModeField As Boolean
	
	Public Property CatalogId() As String
		Get
			Return Me.catalogIdField
		End Get
		Set
			Me.catalogIdField = value
		End Set
	End Property
	
	''' <summary>
	''' The item elements of this array and the next four are qualified with the catalog namespace,
	''' not the class's own namespace. IsNullable false means a null entry is not written as a nil
	''' element.
	''' </summary>
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog", IsNullable:=false)>  _
	Public Property Products() As Product()
		Get
			Return Me.productsField
		End Get
		Set
			Me.productsField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog", IsNullable:=false)>  _
	Public Property PriceLists() As PriceList()
		Get
			Return Me.priceListsField
		End Get
		Set
			Me.priceListsField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog", IsNullable:=false)>  _
	Public Property TaxRates() As TaxRate()
		Get
			Return Me.taxRatesField
		End Get
		Set
			Me.taxRatesField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog", IsNullable:=false)>  _
	Public Property PrintMasks() As PrintMask()
		Get
			Return Me.printMasksField
		End Get
		Set
			Me.printMasksField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog", IsNullable:=false)>  _
	Public Property TicketMedias() As TicketMedia()
		Get
			Return Me.ticketMediasField
		End Get
		Set
			Me.ticketMediasField = value
		End Set
	End Property
	
	''' <summary>
	''' From here on, the array items use the common namespace instead of the catalog one.
	''' </summary>
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
	Public Property AttributeTypes() As AttributeType()
		Get
			Return Me.attributeTypesField
		End Get
		Set
			Me.attributeTypesField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
	Public Property TimePeriods() As TimePeriod()
		Get
			Return Me.timePeriodsField
		End Get
		Set
			Me.timePeriodsField = value
		End Set
	End Property
	
	''' <summary>
	''' This array, ProductCategories and PriceCategories share the Category item type. In the XML
	''' they differ only by the wrapper element named after each property.
	''' </summary>
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
	Public Property ConsumerCategories() As Category()
		Get
			Return Me.consumerCategoriesField
		End Get
		Set
			Me.consumerCategoriesField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
	Public Property ProductCategories() As Category()
		Get
			Return Me.productCategoriesField
		End Get
		Set
			Me.productCategoriesField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
	Public Property ValidityCategories() As ValidityCategory()
		Get
			Return Me.validityCategoriesField
		End Get
		Set
			Me.validityCategoriesField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
	Public Property PriceCategories() As Category()
		Get
			Return Me.priceCategoriesField
		End Get
		Set
			Me.priceCategoriesField = value
		End Set
	End Property
	
	''' <summary>
	''' A single flag that selects the tax calculation mode. Nothing in this class reads it; it is
	''' only carried along with the rest of the catalog data.
	''' </summary>
	Public Property SwissTaxCalculationMode() As Boolean
		Get
			Return Me.swissTaxCalculationModeField
		End Get
		Set
			Me.swissTaxCalculationModeField = value
		End Set
	End Property
End Class
