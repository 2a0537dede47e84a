''' <summary>
''' Wert, der einer Einheit unterliegt und Währungsfrei ist
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class Value

    ''' <summary>
    ''' The amount is a Decimal paired with a unit instead of a currency, which is how Value differs
    ''' from Money. PriceListItem uses it for Value, ValueUntil and IntervalStep.
    ''' </summary>
    Private amountField As Decimal

    ''' <summary>
    ''' Unit has no Specified flag, so it is always written, and XML without it reads as the enum's
    ''' zero value.
    ''' </summary>
    Private unitField As ValueUnitEnum

    Public Property Amount() As Decimal
        Get
            Return Me.amountField
        End Get
        Set(value As Decimal)
            Me.amountField = value
        End Set
    End Property

    Public Property Unit() As ValueUnitEnum
        Get
            Return Me.unitField
        End Get
        Set(value As ValueUnitEnum)
            Me.unitField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Item einer Liste von Steuerartikeln
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class TaxRateItem

    ''' <summary>
    ''' The percentage is stored exactly as passed. No scaling is applied here, so whether 19 or
    ''' 0.19 stands for nineteen percent is not settled by this class.
    ''' </summary>
    Private taxRatePercentageField As Decimal

    Private validFromField As Date

    Private fiscalIdField As String

    Public Property TaxRatePercentage() As Decimal
        Get
            Return Me.taxRatePercentageField
        End Get
        Set(value As Decimal)
            Me.taxRatePercentageField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType date writes only the calendar date. Any time of day in ValidFrom is dropped on
    ''' serialization and reads back as midnight.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property ValidFrom() As Date
        Get
            Return Me.validFromField
        End Get
        Set(value As Date)
            Me.validFromField = value
        End Set
    End Property

    Public Property FiscalId() As String
        Get
            Return Me.fiscalIdField
        End Get
        Set(value As String)
            Me.fiscalIdField = value
        End Set
    End Property

    ''' <summary>
    ''' Konstruktor zur Berücksichtigung des notierlichen Inkraftetretungsdatum
    ''' </summary>
    ''' <param name="ValidFrom">Startdatum ab der der Steuersatz Gültigkeit erhält</param>
    ''' <param name="TaxRatePercentage">Steuersatzwert</param>
    Public Sub New(ValidFrom As Date, TaxRatePercentage As Decimal)

        ' Assigns through the properties, so the setters run. FiscalId stays Nothing.
        Me.ValidFrom = ValidFrom
        Me.TaxRatePercentage = TaxRatePercentage

    End Sub

    ''' <summary>
    ''' Nichtfunktioneller Konstruktor
    ''' </summary>
    Public Sub New()

    End Sub

End Class
