' Models repeating time periods in the common namespace. TimePeriodSeriesBase carries an optional
' validity window plus a start and end time of day. Its four XmlInclude subclasses add the part
' that repeats: nothing more for daily series, a month-day range for yearly series, a day-of-month
' range for monthly series and a weekday list for weekday series.
Imports System.Xml.Serialization

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 XmlInclude(GetType(MonthlyTimePeriodSeries)), _
 XmlInclude(GetType(WeekdayTimePeriodSeries)), _
 XmlInclude(GetType(YearlyTimePeriodSeries)), _
 XmlInclude(GetType(DailyTimePeriodSeries))> _
Public MustInherit Class TimePeriodSeriesBase
  Inherits TimePeriod

  ''' <summary>
  ''' DataType date writes only the calendar date, so any time part of ValidFrom is dropped. If
  ''' ValidFromSpecified is False, the element is omitted entirely and the series is open at that
  ''' end.
  ''' </summary>
  <XmlElement(DataType:="date")> _
  Public Property ValidFrom As Date
  <XmlIgnore()> _
  Public Property ValidFromSpecified As Boolean

  <XmlElement(DataType:="date")> _
  Public Property ValidTo As Date
  <XmlIgnore()> _
  Public Property ValidToSpecified As Boolean

  ''' <summary>
  ''' DataType time writes only the time of day, so the date part of StartTime and EndTime is
  ''' dropped; neither has a Specified flag, so both are always written.
  ''' </summary>
  <XmlElement(DataType:="time")> _
  Public Property StartTime As Date

  <XmlElement(DataType:="time")> _
  Public Property EndTime As Date

End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class DailyTimePeriodSeries
  Inherits TimePeriodSeriesBase

End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class YearlyTimePeriodSeries
  Inherits TimePeriodSeriesBase

  ''' <summary>
  ''' Strings in xs:gMonthDay form, for example --03-01 to --05-31; nothing here parses them or
  ''' checks order or a range that wraps past year end.
  ''' </summary>
  <XmlElement(DataType:="gMonthDay")> _
  Public Property StartMonthAndDay As String

  <XmlElement(DataType:="gMonthDay")> _
  Public Property EndMonthAndDay As String

End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class MonthlyTimePeriodSeries
  Inherits TimePeriodSeriesBase

  ''' <summary>
  ''' Strings in xs:gDay form, for example ---05 to ---20; nothing here handles a day beyond the end
  ''' of a shorter month.
  ''' </summary>
  <XmlElement(DataType:="gDay")> _
  Public Property StartDay As String

  <XmlElement(DataType:="gDay")> _
  Public Property EndDay As String

End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class WeekdayTimePeriodSeries
  Inherits TimePeriodSeriesBase

  ''' <summary>
  ''' Written as a Weekdays wrapper with one Weekday element per entry; an empty array writes an
  ''' empty wrapper, and a Nothing array writes none.
  ''' </summary>
  <XmlArrayItem("Weekday", IsNullable:=False)> _
  Public Property Weekdays() As DayOfWeekEnum()

End Class
