' Holds shared building blocks in the common namespace: two TimePeriod variants and a family of
' attribute type definitions. AttributeType is the abstract base with Id, Tag and localized Name
' and Description. Each of its eleven XmlInclude subclasses adds the constraints for one kind of
' value, such as a regular expression, numeric bounds or a list of enum items. The numeric
' subclasses repeat one pattern: a bound plus an XmlIgnore Specified flag that decides whether the
' bound is written. Nothing here checks values against these constraints; the classes only carry
' them through XmlSerializer.
Imports System.Xml.Serialization
Imports System.Web.Services

''' <summary>
''' Holds its two operands only as string identifiers; nothing here resolves them or checks that
''' they refer to existing periods.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class AndTimePeriodNode
  Inherits TimePeriod

  Public Property Operand1ID As String

  Public Property Operand2ID As String


End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class TimeRange
  Inherits TimePeriod

  ''' <summary>
  ''' Start and End are full DateTime values with no date-only DataType, and nothing here checks
  ''' that Start comes before End.
  ''' </summary>
  Public Property Start As DateTime
  ''' <summary>
  ''' The brackets escape the End keyword; the property and its XML element are still named End.
  ''' </summary>
  Public Property [End] As DateTime
End Class

''' <summary>
''' A subclass can be serialized through an AttributeType reference only if it is listed here;
''' otherwise XmlSerializer throws InvalidOperationException.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common"), _
 XmlInclude(GetType(StringAttributeType)), _
 XmlInclude(GetType(IntAttributeType)), _
 XmlInclude(GetType(DecimalAttributeType)), _
 XmlInclude(GetType(BooleanAttributeType)), _
 XmlInclude(GetType(ImageAttributeType)), _
 XmlInclude(GetType(LongAttributeType)), _
 XmlInclude(GetType(DateAttributeType)), _
 XmlInclude(GetType(DateTimeAttributeType)), _
 XmlInclude(GetType(BinaryAttributeType)), _
 XmlInclude(GetType(EnumAttributeType)), _
 XmlInclude(GetType(UnsignedLongAttributeType))> _
Public MustInherit Class AttributeType
   ''' <summary>
   ''' Id and Tag are plain strings, and nothing here requires them to be unique.
   ''' </summary>
   Public Property Id As String
   Public Property Tag As String
   ''' <summary>
   ''' The item has no explicit namespace, so LocalizedText entries are written in this type's
   ''' common namespace.
   ''' </summary>
   <XmlArrayItem(IsNullable:=False)> _
   Public Property Name() As LocalizedText()
   <XmlArrayItem(IsNullable:=False)> _
   Public Property Description() As LocalizedText()
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class StringAttributeType
  Inherits AttributeType
  ''' <summary>
  ''' Held only as text; nothing here compiles or applies the expression.
  ''' </summary>
  Public Property RegularExpression As String
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class IntAttributeType
  Inherits AttributeType
  ''' <summary>
  ''' Each bound is written only when its Specified flag is True. For example, MinIncluded 1 with
  ''' MinIncludedSpecified True and MaxIncludedSpecified False writes only the lower bound, leaving
  ''' the range open above. Setting MinIncluded without its flag writes nothing.
  ''' </summary>
  Public Property MinIncluded As Integer
  <XmlIgnoreAttribute()> _
  Public Property MinIncludedSpecified As Boolean
  Public Property MaxIncluded As Integer
  <XmlIgnoreAttribute()> _
  Public Property MaxIncludedSpecified As Boolean
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class DecimalAttributeType
  Inherits AttributeType
  ''' <summary>
  ''' Uses the same bound-and-flag pattern with Decimal bounds; nothing checks that MinIncluded does
  ''' not exceed MaxIncluded.
  ''' </summary>
  Public Property MinIncluded As Decimal
  <XmlIgnoreAttribute()> _
  Public Property MinIncludedSpecified As Boolean
  Public Property MaxIncluded As Decimal
  <XmlIgnoreAttribute()> _
  Public Property MaxIncludedSpecified As Boolean
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class LongAttributeType
  Inherits AttributeType
  ''' <summary>
  ''' Uses the same bound-and-flag pattern with Long bounds.
  ''' </summary>
  Public Property MinIncluded As Long
  <XmlIgnoreAttribute()> _
  Public Property MinIncludedSpecified As Boolean
  Public Property MaxIncluded As Long
  <XmlIgnoreAttribute()> _
  Public Property MaxIncludedSpecified As Boolean
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class UnsignedLongAttributeType
  Inherits AttributeType
  ''' <summary>
  ''' ULong bounds cannot be negative, so a lower bound of 0 excludes nothing, yet it is still
  ''' written whenever MinIncludedSpecified is True.
  ''' </summary>
  Public Property MinIncluded As ULong
  <XmlIgnoreAttribute()> _
  Public Property MinIncludedSpecified As Boolean
  Public Property MaxIncluded As ULong
  <XmlIgnoreAttribute()> _
  Public Property MaxIncludedSpecified As Boolean
End Class

''' <summary>
''' This type, like the date, date-time, binary and image types below, adds no constraints; only the
''' type name written as xsi:type tells them apart.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class BooleanAttributeType
  Inherits AttributeType
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class DateAttributeType
  Inherits AttributeType
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class DateTimeAttributeType
  Inherits AttributeType
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class BinaryAttributeType
  Inherits AttributeType
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class ImageAttributeType
  Inherits AttributeType
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class EnumAttributeType
  Inherits AttributeType
  ''' <summary>
  ''' Lists the allowed choices; nothing here requires the item values to be distinct.
  ''' </summary>
  <XmlArrayItem(IsNullable:=False)> _
  Public Property EnumAttributeItems() As EnumAttributeItem()
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class EnumAttributeItem
  ''' <summary>
  ''' Name is the choice's localized label, and Value is the value stored when that choice is
  ''' picked.
  ''' </summary>
  <XmlArrayItem(IsNullable:=False)> _
  Public Property Name() As LocalizedText()
  Public Property Value() As AttributeValue
End Class
