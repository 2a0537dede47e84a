' Defines the serializable data classes for a contractor description and for the time periods and
' categories it uses, each mapped to XML elements and attributes through System.Xml.Serialization
' attributes. Optional value-type members come in pairs with an XmlIgnore'd Specified flag, which
' the serializer reads to decide whether to write the element and sets when it reads one back.
' Most Specified flags must be set by the caller. TimePeriodSeriesBase sets its own flags in the
' ValidFrom and ValidTo setters, and AgeCategory sets them in its constructor. Contractor adds
' shared serialize and deserialize wrappers over XmlManager, and a reflection-based clean routine
' that walks an object graph and replaces empty generic collections with Nothing.
Option Strict Off
Option Explicit On

''' <summary>
''' Combines two other periods by identifier. Only the two strings are stored, and nothing in this
''' class looks up or checks the periods they name.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class AndTimePeriodNode
    Inherits TimePeriod

    ''' <summary>
    ''' Both operand identifiers are plain strings with no default, so they stay Nothing until
    ''' assigned, and a Nothing string member is left out of the XML.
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

    Public Property Operand2ID() As String
        Get
            Return Me.operand2IDField
        End Get
        Set(ByVal value As String)
            Me.operand2IDField = value
        End Set
    End Property
End Class

''' <summary>
''' The XmlInclude list lets the serializer accept the four series types wherever this base type or
''' TimePeriod is declared, marking each instance with its concrete type. A new series subclass has
''' to be added here, or serializing it through a base-typed member fails.
''' </summary>
<System.Xml.Serialization.XmlIncludeAttribute(GetType(WeekdayTimePeriodSeries)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(YearlyTimePeriodSeries)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(MonthlyTimePeriodSeries)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DailyTimePeriodSeries)), _
 Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public MustInherit Class TimePeriodSeriesBase
    Inherits TimePeriod

    ''' <summary>
    ''' Date fields start at Date.MinValue. Because of the compare-before-assign setters below,
    ''' assigning that same value to a fresh instance does not count as setting it.
    ''' </summary>
    Private validFromField As Date

    ''' <summary>
    ''' Read by the serializer through ValidFromSpecified. While False, ValidFrom is left out of the
    ''' XML whatever validFromField holds.
    ''' </summary>
    Private validFromFieldSpecified As Boolean

    Private validToField As Date

    Private validToFieldSpecified As Boolean

    ''' <summary>
    ''' StartTime and EndTime share this base, so every series subclass writes them both.
    ''' </summary>
    Private startTimeField As Date

    Private endTimeField As Date

    ''' <summary>
    ''' The serializer treats a property named ValidFrom plus "Specified" as the presence flag for
    ''' ValidFrom. Reading a document that contains ValidFrom sets it to True. A caller may also
    ''' clear it to suppress an already-set value.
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

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ValidToSpecified() As Boolean
        Get
            Return Me.validToFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.validToFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date", ElementName:="ValidFrom")> _
    Public Property ValidFrom() As Date
        Get
            ' The getter returns the value as the setter stored it. With DataType date only
            ' the date part of the stored value is written.
            Return Me.validFromField
        End Get
        Set(ByVal value As Date)
            ' The flag turns True only when the new value differs from the stored one. For
            ' example, on a new instance, setting ValidFrom to Date.MinValue compares equal, so
            ' the flag stays False and ValidFrom is not written. If a caller clears the flag and
            ' then assigns the same date again, the flag also stays False. To force output in
            ' these cases, set ValidFromSpecified directly.
            If (Date.Compare(Me.validFromField, value) <> 0) Then
                Me.validFromField = value
                Me.validFromFieldSpecified = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date", ElementName:="ValidTo")> _
    Public Property ValidTo() As Date
        Get
            Return Me.validToField
        End Get
        Set(ByVal value As Date)
            ' Works the same as ValidFrom: only a value different from the stored one raises
            ' ValidToSpecified, so assigning Date.MinValue to a new instance leaves ValidTo
            ' unwritten.
            If (Date.Compare(Me.validToField, value) <> 0) Then
                Me.validToField = value
                Me.validToFieldSpecified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' With DataType time only the time-of-day part of the stored value is written. This member
    ''' has no Specified flag, so StartTime is always emitted, even when it was never set.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="time", ElementName:="StartTime")> _
    Public Property StartTime() As Date
        Get
            Return Me.startTimeField
        End Get
        Set(ByVal value As Date)
            ' The comparison only skips a redundant assignment. There is no flag to raise, so an
            ' unchanged value behaves the same as a changed one.
            If (Date.Compare(Me.startTimeField, value) <> 0) Then
                Me.startTimeField = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' With DataType time only the time-of-day part of the stored value is written. This member
    ''' has no Specified flag, so EndTime is always emitted, even when it was never set.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="time", ElementName:="EndTime")> _
    Public Property EndTime() As Date
        Get
            Return Me.endTimeField
        End Get
        Set(ByVal value As Date)
            If (Date.Compare(Me.endTimeField, value) <> 0) Then
                Me.endTimeField = value
            End If
        End Set
    End Property
End Class

<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class WeekdayTimePeriodSeries
    Inherits TimePeriodSeriesBase
    ''' <summary>
    ''' Nothing until assigned. A Nothing array writes no Weekdays element, while an empty array
    ''' writes an empty one.
    ''' </summary>
    Private weekdaysField() As DayOfWeekEnum

    ''' <summary>
    ''' Each entry is written as its own Weekday child element under a Weekdays wrapper, and
    ''' IsNullable False means entries get no xsi:nil form.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Weekday", IsNullable:=False)> _
    Public Property Weekdays() As DayOfWeekEnum()
        Get
            Return Me.weekdaysField
        End Get
        Set(ByVal value As DayOfWeekEnum())
            Me.weekdaysField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds no members. Its concrete type is what marks a daily series, and it carries only the
''' validity window and the start and end times from the base.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class DailyTimePeriodSeries
    Inherits TimePeriodSeriesBase
End Class

<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class MonthlyTimePeriodSeries
    Inherits TimePeriodSeriesBase

    ''' <summary>
    ''' The days are held as strings, not numbers. The property stores whatever it is given, and the
    ''' gDay data type governs only how the serializer treats the text.
    ''' </summary>
    Private startDayField As String

    Private endDayField As String

    ''' <summary>
    ''' Mapped to the XML Schema gDay type. Serializing a string that is not in that form can fail
    ''' inside the serializer rather than in this setter.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="gDay")> _
    Public Property StartDay() As String
        Get
            Return Me.startDayField
        End Get
        Set(ByVal value As String)
            Me.startDayField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="gDay")> _
    Public Property EndDay() As String
        Get
            Return Me.endDayField
        End Get
        Set(ByVal value As String)
            Me.endDayField = value
        End Set
    End Property
End Class

<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class YearlyTimePeriodSeries
    Inherits TimePeriodSeriesBase

    ''' <summary>
    ''' Like the monthly series, month-and-day bounds are stored as unchecked strings and rely on
    ''' the gMonthDay mapping at serialization time.
    ''' </summary>
    Private startMonthAndDayField As String

    Private endMonthAndDayField As String

    ''' <summary>
    ''' Mapped to the XML Schema gMonthDay type. The same string-form rule applies as for the
    ''' monthly day bounds.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="gMonthDay")> _
    Public Property StartMonthAndDay() As String
        Get
            Return Me.startMonthAndDayField
        End Get
        Set(ByVal value As String)
            Me.startMonthAndDayField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="gMonthDay")> _
    Public Property EndMonthAndDay() As String
        Get
            Return Me.endMonthAndDayField
        End Get
        Set(ByVal value As String)
            Me.endMonthAndDayField = value
        End Set
    End Property
End Class

''' <summary>
''' A single closed span from Start to End. Neither constructor checks that Start precedes End.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class TimeRange
    Inherits TimePeriod

    Private startField As Date

    Private endField As Date

    ''' <summary>
    ''' Start and End have no Specified flag, so both are always written as a date, taken from
    ''' the stored date.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date", ElementName:="Start")> _
    Public Property Start() As Date
        Get
            Return Me.startField
        End Get
        Set(ByVal value As Date)
            ' Without a Specified flag the compare only avoids rewriting an equal value. Start is
            ' serialized either way, as Date.MinValue if never set.
            If (Date.Compare(Me.startField, value) <> 0) Then
                Me.startField = value
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date", ElementName:="End")> _
    Public Property [End]() As Date
        Get
            Return Me.endField
        End Get
        Set(ByVal value As Date)
            If (Date.Compare(Me.endField, value) <> 0) Then
                Me.endField = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The serializer needs a public parameterless constructor to build instances while reading
    ''' XML.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Id is inherited from TimePeriod. The dates go through the property setters, so the
    ''' compare-before-assign logic applies.
    ''' </summary>
    Public Sub New(ByVal Id As String, ByVal startDate As Date, ByVal endDate As Date)
        MyBase.New()
        Me.Id = Id
        Me.Start = startDate
        Me.End = endDate
    End Sub
End Class

''' <summary>
''' Lists every category subtype, both direct children and the grandchildren under ConsumerCategory,
''' so a Category-typed member can carry any of them with its concrete type recorded.
''' </summary>
<System.Xml.Serialization.XmlIncludeAttribute(GetType(ValidityCategory)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(ConsumerCategory)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(AgeCategory)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DateCategory)), _
 Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Category

    Private idField As String

    ''' <summary>
    ''' Name and Description are arrays of LocalizedText. Presumably each entry holds the text for
    ''' one language, though that type's members are not shown here.
    ''' </summary>
    Private nameField() As LocalizedText

    Private descriptionField() As LocalizedText

    ''' <summary>
    ''' A ULong defaults to 0, which cannot be told apart from an explicit 0 except through
    ''' sortOrderFieldSpecified.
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

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As LocalizedText())
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As LocalizedText())
            Me.descriptionField = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the date setters in TimePeriodSeriesBase, assigning here does not raise
    ''' SortOrderSpecified. A caller must set both, or SortOrder is dropped from the XML.
    ''' </summary>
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

    ''' <summary>
    ''' Sets only Id. Every other member keeps its default, and the Specified flags stay False.
    ''' </summary>
    Public Sub New(ByVal Id As String)
        MyBase.New()
        Me.Id = Id
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub
End Class

<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class ValidityCategory
    Inherits Category

    ''' <summary>
    ''' ValidityValue and ValueUnit have no Specified flags, so both are always written. An unset
    ''' value goes out as 0 together with the enum's zero-valued member.
    ''' </summary>
    Private validityValueField As Decimal

    Private valueUnitField As ValueUnitEnum

    ''' <summary>
    ''' Variable, MinValue and MaxValue each pair with a Specified flag that must be set by hand.
    ''' For example, setting MinValue to 5 alone writes nothing for it until MinValueSpecified is
    ''' True.
    ''' </summary>
    Private variableField As Boolean

    Private variableFieldSpecified As Boolean

    Private minValueField As Decimal

    Private minValueFieldSpecified As Boolean

    Private maxValueField As Decimal

    Private maxValueFieldSpecified As Boolean

    Public Property ValidityValue() As Decimal
        Get
            Return Me.validityValueField
        End Get
        Set(ByVal value As Decimal)
            Me.validityValueField = value
        End Set
    End Property

    Public Property ValueUnit() As ValueUnitEnum
        Get
            Return Me.valueUnitField
        End Get
        Set(ByVal value As ValueUnitEnum)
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

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Delegates to Category's Id constructor, so Id is the only member set.
    ''' </summary>
    Public Sub New(ByVal Id As String)
        MyBase.New(Id)
    End Sub

End Class

''' <summary>
''' Repeats the AgeCategory and DateCategory includes already on Category, so a member declared as
''' ConsumerCategory can also carry either subtype.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(AgeCategory)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DateCategory))> _
Public Class ConsumerCategory
    Inherits Category

    ''' <summary>
    ''' Needed for deserialization, and called by both subclass constructors through MyBase.New.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class

<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class DateCategory
    Inherits ConsumerCategory

    ''' <summary>
    ''' Holds three date windows: overall, male and female. Each bound has its own Specified flag,
    ''' so any subset can be sent.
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
    ''' This setter only stores the date, unlike ValidFrom in TimePeriodSeriesBase.
    ''' FromDateSpecified must be set to True separately, or the value is not written. The same
    ''' holds for the other five date properties here.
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

    Public Sub New()
        MyBase.New()
    End Sub

End Class

<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class AgeCategory
    Inherits ConsumerCategory

    ''' <summary>
    ''' Six age bounds stored as Long, each with a presence flag. MinAgeIncluded and MaxAgeIncluded
    ''' are the only ones set by a constructor.
    ''' </summary>
    Private minAgeIncludedField As Long

    Private minAgeIncludedFieldSpecified As Boolean

    Private maxAgeIncludedField As Long

    Private maxAgeIncludedFieldSpecified As Boolean

    Private maleMinAgeInclField As Long

    Private maleMinAgeInclFieldSpecified As Boolean

    Private maleMaxAgeInclField As Long

    Private maleMaxAgeInclFieldSpecified As Boolean

    Private femaleMinAgeInclField As Long

    Private femaleMinAgeInclFieldSpecified As Boolean

    Private femaleMaxAgeInclField As Long

    Private femaleMaxAgeInclFieldSpecified As Boolean

    ''' <summary>
    ''' The setter leaves MinAgeIncludedSpecified alone. After the parameterless constructor, a
    ''' caller must set both the value and the flag.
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

    ''' <summary>
    ''' The male and female bounds follow the same rule: value and flag are separate, and nothing
    ''' here checks that a minimum does not exceed its maximum.
    ''' </summary>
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

    ''' <summary>
    ''' ConsumerCategory has no Id constructor, so the chain runs through the parameterless ones and
    ''' Id is assigned afterwards.
    ''' </summary>
    Public Sub New(ByVal Id As String, ByVal minimumAge As Long, ByVal maximumAge As Long)
        MyBase.New()
        Me.MinAgeIncluded = minimumAge
        Me.MaxAgeIncluded = maximumAge
        Me.Id = Id
        ' These flags are what make the two ages appear in the XML. Without them, an AgeCategory
        ' built with minimum 18 and maximum 65 would serialize with neither bound. The
        ' gender-specific bounds stay unflagged.
        Me.MinAgeIncludedSpecified = True
        Me.MaxAgeIncludedSpecified = True
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

End Class

''' <summary>
''' The root type of the contractor namespace. It carries identity, localized texts, language and
''' currency settings, supported chip types and manufacturers, season dates and access locations,
''' and it offers the shared serialize, deserialize and clean helpers.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractor"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Contractor

    Private contractorIdField As String

    Private contractorNameField() As LocalizedText

    Private contractorDescriptionField() As LocalizedText

    ''' <summary>
    ''' DefaultLanguage is a non-optional enum with no Specified flag, so it is always written, as
    ''' the zero-valued member if never set.
    ''' </summary>
    Private defaultLanguageField As LanguageCodeEnum

    Private supportedLanguageSetField() As LanguageCodeEnum

    Private defaultCurrencyField As Currency

    Private supportedCurrencySetField() As Currency

    Private supportedChipTypeSetField() As ContractorSystemChipType

    Private supportedManufacturersField() As String

    Private defaultCalculationRuleField As CalculationCodeEnum

    ''' <summary>
    ''' Only DefaultCalculationRule among the enum members is optional. It is written only while
    ''' this flag is True.
    ''' </summary>
    Private defaultCalculationRuleFieldSpecified As Boolean

    Private seasonField As Season

    Private accessLocationsField() As LocationDescriptor

    Public Property ContractorId() As String
        Get
            Return Me.contractorIdField
        End Get
        Set(ByVal value As String)
            Me.contractorIdField = value
        End Set
    End Property

    ''' <summary>
    ''' The wrapper element stays in the contractor namespace, while each LocalizedText item is
    ''' qualified with the common namespace given here.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property ContractorName() As LocalizedText()
        Get
            Return Me.contractorNameField
        End Get
        Set(ByVal value As LocalizedText())
            Me.contractorNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property ContractorDescription() As LocalizedText()
        Get
            Return Me.contractorDescriptionField
        End Get
        Set(ByVal value As LocalizedText())
            Me.contractorDescriptionField = value
        End Set
    End Property

    Public Property DefaultLanguage() As LanguageCodeEnum
        Get
            Return Me.defaultLanguageField
        End Get
        Set(ByVal value As LanguageCodeEnum)
            Me.defaultLanguageField = value
        End Set
    End Property

    ''' <summary>
    ''' Each language entry is written as a LanguageSet child element, not under the enum's own type
    ''' name.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("LanguageSet", IsNullable:=False)> _
    Public Property SupportedLanguageSet() As LanguageCodeEnum()
        Get
            Return Me.supportedLanguageSetField
        End Get
        Set(ByVal value As LanguageCodeEnum())
            Me.supportedLanguageSetField = value
        End Set
    End Property

    Public Property DefaultCurrency() As Currency
        Get
            Return Me.defaultCurrencyField
        End Get
        Set(ByVal value As Currency)
            Me.defaultCurrencyField = value
        End Set
    End Property

    ''' <summary>
    ''' Each currency entry is written as a CurrencySet element. DefaultCurrency is a separate,
    ''' single Currency member that is not tied to this array.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CurrencySet", IsNullable:=False)> _
    Public Property SupportedCurrencySet() As Currency()
        Get
            Return Me.supportedCurrencySetField
        End Get
        Set(ByVal value As Currency())
            Me.supportedCurrencySetField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property SupportedChipTypeSet() As ContractorSystemChipType()
        Get
            Return Me.supportedChipTypeSetField
        End Get
        Set(ByVal value As ContractorSystemChipType())
            Me.supportedChipTypeSetField = value
        End Set
    End Property

    ''' <summary>
    ''' Manufacturer names are plain strings written as FlexSpaceManufacturer items in the common
    ''' namespace, and no Nothing entries are allowed as nil.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("FlexSpaceManufacturer", Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property SupportedManufacturers() As String()
        Get
            Return Me.supportedManufacturersField
        End Get
        Set(ByVal value As String())
            Me.supportedManufacturersField = value
        End Set
    End Property

    Public Property DefaultCalculationRule() As CalculationCodeEnum
        Get
            Return Me.defaultCalculationRuleField
        End Get
        Set(ByVal value As CalculationCodeEnum)
            Me.defaultCalculationRuleField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property DefaultCalculationRuleSpecified() As Boolean
        Get
            Return Me.defaultCalculationRuleFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.defaultCalculationRuleFieldSpecified = value
        End Set
    End Property

    Public Property Season() As Season
        Get
            Return Me.seasonField
        End Get
        Set(ByVal value As Season)
            Me.seasonField = value
        End Set
    End Property

    ''' <summary>
    ''' Declared with the abstract LocationDescriptor, so the entries are always instances of one of
    ''' its included subclasses.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property AccessLocations() As LocationDescriptor()
        Get
            Return Me.accessLocationsField
        End Get
        Set(ByVal value As LocationDescriptor())
            Me.accessLocationsField = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A new XmlManager is built for the Contractor type on each call. The XML comes back through
    ''' the ByRef parameter, and the Boolean result is XmlManager's own success value passed
    ''' straight through.
    ''' </summary>
    Public Shared Function serialize(ByVal obj As Contractor, ByRef xml As String) As Boolean
        Dim x As New XmlManager(GetType(Contractor))
        Return x.serialize(obj, xml)
    End Function

    ''' <summary>
    ''' The mirror of serialize: the parsed object is returned through the ByRef obj, and the
    ''' success flag comes from XmlManager.deserialize.
    ''' </summary>
    Public Shared Function deserialize(ByVal xml As String, ByRef obj As Contractor) As Boolean
        Dim x As New XmlManager(GetType(Contractor))
        Return x.deserialize(xml, obj)
    End Function

    ''' <summary>
    ''' Walks an object graph by reflection and turns empty generic collections into Nothing, so
    ''' that the serializer writes no element for them. The object passed in must not be Nothing,
    ''' because o.GetType is called on it first.
    ''' </summary>
    Public Shared Sub clean(ByVal o As Object)
        Dim t As Type = o.GetType
        ' GetProperties with no arguments returns the public properties. Properties whose type
        ' falls in neither namespace tested below, such as String, Date or numeric members, are
        ' ignored.
        Dim objProperties() As System.Reflection.PropertyInfo = t.GetProperties
        For Each prop As System.Reflection.PropertyInfo In objProperties
            ' Generic collection types are matched by their namespace prefix. A type such as
            ' List(Of T) qualifies, while arrays are judged by the namespace their Type reports.
            If (prop.PropertyType.Namespace.StartsWith("System.Collections.Generic")) Then
                ' Guards the cast below, so only types that can be enumerated reach the
                ' enumerator.
                If GetType(System.Collections.IEnumerable).IsAssignableFrom(prop.PropertyType) Then
                    ' TryCast gives Nothing when the property currently holds no collection, and
                    ' that case is skipped.
                    Dim v As System.Collections.IEnumerable = TryCast(prop.GetValue(o, Nothing), System.Collections.IEnumerable)
                    If Not v Is Nothing Then
                        Dim iter As System.Collections.IEnumerator = v.GetEnumerator
                        ' Positions the enumerator before the first element, so the MoveNext test
                        ' that follows looks at the first item.
                        iter.Reset()
                        ' If there is no first element the collection is empty, and the property
                        ' is set to Nothing. A collection with items is kept, and its items are
                        ' cleaned instead.
                        If Not iter.MoveNext Then
                            prop.SetValue(o, Nothing, Nothing)
                        Else
                            ' The emptiness test consumed the first element, so the enumerator is
                            ' rewound before the loop. Without this, the first item would be
                            ' skipped.
                            iter.Reset()
                            Do While iter.MoveNext
                                ' Each item is cleaned recursively. For a collection of two items,
                                ' clean runs twice, once per item, and each run walks that item's
                                ' properties the same way.
                                clean(iter.Current)
                            Loop
                        End If
                    End If
                End If
            ElseIf (prop.PropertyType.Namespace.StartsWith(GetType(Contractor).Namespace)) Then
                ' Properties whose type lives in this assembly's model namespace are followed
                ' into. A Nothing value stops the descent, because clean would otherwise call
                ' GetType on Nothing.
                Dim v As Object = prop.GetValue(o, Nothing)
                If (v IsNot Nothing) Then
                    clean(v)
                End If
            End If
        Next
    End Sub

End Class

''' <summary>
''' Describes one currency with its code, rounding settings, display names and optional numeric
''' details. Only the three numeric members at the end have presence flags.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractor"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Currency

    Private currencyCodeField As CurrencyCodeEnum

    Private roundingRuleField As RoundingRuleCodeEnum

    ''' <summary>
    ''' RoundingRule and RoundingPrecision have no Specified flags and are always written, as the
    ''' enum's zero member and 0 when unset.
    ''' </summary>
    Private roundingPrecisionField As Decimal

    Private currency1Field As String

    Private fractionalCurrencyField As String

    Private digitsAfterDecimalPointField As Integer

    Private digitsAfterDecimalPointFieldSpecified As Boolean

    Private fractionalUnitField As Integer

    Private fractionalUnitFieldSpecified As Boolean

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
    ''' Named Currency1 in code but written as a Currency element, through the XmlElement name.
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

    ''' <summary>
    ''' DigitsAfterDecimalPoint, FractionalUnit and ForeignCurrencyIndex each need their Specified
    ''' flag set to True to be written. Assigning the value alone leaves it out of the XML.
    ''' </summary>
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

    Public Sub New()
        MyBase.New()
    End Sub

End Class

''' <summary>
''' Wraps a single chip type code string, so that supported chip types serialize as elements with a
''' ChipTypeCode child.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractor"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class ContractorSystemChipType
    Private chipTypeCodeField As String

    Public Property ChipTypeCode() As String
        Get
            Return Me.chipTypeCodeField
        End Get
        Set(ByVal value As String)
            Me.chipTypeCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the field directly instead of going through ChipTypeCode. The result is the same,
    ''' since the setter only assigns.
    ''' </summary>
    Public Sub New(ByVal _chipTypeCode As String)
        MyBase.New()
        chipTypeCodeField = _chipTypeCode
    End Sub

    ''' <summary>
    ''' Required by the serializer, which builds instances with no arguments and then fills
    ''' ChipTypeCode from the XML.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class

''' <summary>
''' Holds the current and next season bounds. Each is written as an XML attribute on the Season
''' element instead of as a child element.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractor"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Season

    Private actualSeasonStartDateField As Date

    Private actualSeasonEndDateField As Date

    Private nextSeasonStartDateField As Date

    Private nextSeasonEndDateField As Date

    ''' <summary>
    ''' An attribute-mapped Date has no presence flag here, so all four attributes are always
    ''' written, as Date.MinValue if never set.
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

    Public Sub New()
        MyBase.New()
    End Sub

End Class

''' <summary>
''' Abstract base for the location kinds used in AccessLocations. The XmlInclude list names the
''' gate, checkpoint and area descriptors as the subtypes the serializer may write and read in its
''' place.
''' </summary>
<Serializable(), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(GateDescriptor)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CheckpointDescriptor)), _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(AreaDescriptor)), _
 System.Xml.Serialization.XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractor"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public MustInherit Class LocationDescriptor

    Private idField As String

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
    ''' As in Contractor, the Name and Description items are qualified with the common namespace
    ''' while their wrapper element stays in the contractor namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As LocalizedText())
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As LocalizedText())
            Me.descriptionField = value
        End Set
    End Property

End Class
