' Holds a contractor's identity, localized names and descriptions, default and supported
' languages, currencies, chip types, manufacturers, calculation rule, season and access locations
' for XmlSerializer, which writes each public property as an element and each array as a wrapper
' element around its items.
Imports System.ComponentModel
Imports System.Xml.Serialization
<Serializable()> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015")> _
<XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")> _
Public Class Contractor

	Public Property ContractorId As String

	<XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
	Public Property ContractorName As LocalizedText()

	<XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
	Public Property ContractorDescription As LocalizedText()


	Public Property DefaultLanguage As LanguageCodeEnum
	''' <summary>
	''' Each language is written as a LanguageSet child of SupportedLanguageSet, and Nothing entries
	''' are skipped.
	''' </summary>
	<XmlArrayItem("LanguageSet", IsNullable:=False)> _
	Public Property SupportedLanguageSet As LanguageCodeEnum()


	Public Property DefaultCurrency As Currency
	<XmlArrayItem("CurrencySet", IsNullable:=False)> _
	Public Property SupportedCurrencySet As Currency()

	<XmlArrayItem(IsNullable:=False)> _
	Public Property SupportedChipTypeSet As ContractorSystemChipType()


	<XmlArrayItem("FlexSpaceManufacturer", [Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
	Public Property SupportedManufacturers As String()


	Public Property DefaultCalculationRule As CalculationCodeEnum
	''' <summary>
	''' XmlSerializer writes DefaultCalculationRule only while this flag is True and sets it True
	''' when reading finds the element; XmlIgnore keeps the flag itself out of the XML.
	''' </summary>
	<XmlIgnore()> _
	Public Property DefaultCalculationRuleSpecified As Boolean


	Public Property Season As Season

	<XmlArrayItem(IsNullable:=False)> _
	Public Property AccessLocations As LocationDescriptor()

End Class
