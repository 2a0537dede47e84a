' Defines the serializable print layout model in the catalog namespace. A PrintMaskItem places one
' element by Location, Size, Angle, an optional Frame and a Usage. Its BitmapPrintMaskItem variant
' holds a BitmapPrintItem that says where the picture comes from. Text content is modelled by
' TextPrintItem and its three variants, and bitmap content by BitmapPrintItem and its three
' variants. Font, Color and Coordinates are plain value holders. Each abstract base lists its
' variants with XmlInclude so XmlSerializer can write and read a derived instance through a
' base-typed property, tagging it with xsi:type.
Imports System.Xml.Serialization
Imports System.Web.Services

''' <summary>
''' Holds the font settings as data only; nothing here checks that Name is installed or that Size is
''' positive.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class Font

  Public Property Name As String
  ''' <summary>
  ''' Decimal with no Specified companion, so it is always written, as 0 when never set.
  ''' </summary>
  Public Property Size As Decimal
  ''' <summary>
  ''' The array is written as a Style wrapper with one FontStyle child per entry, so several styles
  ''' can be combined; IsNullable False means null entries get no nil element, and a Nothing array
  ''' omits the wrapper.
  ''' </summary>
  <XmlArrayItem("FontStyle", IsNullable:=False)> _
  Public Property Style() As FontStyleEnum()
  Public Property Unit As GraphicsUnitEnum

End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class Color
  ''' <summary>
  ''' Each channel is a Byte, so it can only hold 0 to 255.
  ''' </summary>
  Public Property R() As [Byte]
  Public Property G() As [Byte]
  Public Property B() As [Byte]
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class Coordinates
  Public Property X As Decimal
  Public Property Y As Decimal
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class Frame
  ''' <summary>
  ''' A Frame left as Nothing on a mask item omits the Frame element; a Frame whose FrameColor is
  ''' Nothing still writes an empty Frame element.
  ''' </summary>
  Public Property FrameColor() As Color
End Class

''' <summary>
''' Abstract, so only the three XmlInclude variants can be created, and each is written with an
''' xsi:type naming its variant.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog"), _
 XmlInclude(GetType(TextPrintItemFixText)), _
 XmlInclude(GetType(TextPrintItemPlaceHolder)), _
 XmlInclude(GetType(TextPrintItemAttributeName))> _
Public MustInherit Class TextPrintItem
  Public Property FormatString() As String
  ''' <summary>
  ''' Condition is an enum value type and cannot be Nothing, so ConditionSpecified decides whether
  ''' it is written: if the flag is False, Condition is omitted whatever its value, and on read the
  ''' flag becomes True only when the element is present. XmlIgnore keeps the flag out of the XML.
  ''' </summary>
  Public Property Condition As TextPrintItemConditionEnum
  <XmlIgnore()> _
  Public Property ConditionSpecified As Boolean
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class TextPrintItemFixText
  Inherits TextPrintItem
  Public Property Text As String
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class TextPrintItemPlaceHolder
  Inherits TextPrintItem
  Public Property PlaceHolder As TextPlaceHolderEnum
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class TextPrintItemAttributeName
  Inherits TextPrintItem
  Public Property AttributeKey As String
End Class

''' <summary>
''' Has no members of its own and exists only as the common type that BitmapPrintMaskItem holds,
''' whichever of the three variants it is.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog"), _
 XmlInclude(GetType(BitmapPrintItemFixBitmap)), _
 XmlInclude(GetType(BitmapPrintItemAttributeName)), _
 XmlInclude(GetType(BitmapPrintItemPlaceHolder))> _
Public MustInherit Class BitmapPrintItem
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class BitmapPrintItemFixBitmap
  Inherits BitmapPrintItem
  Public Property Bitmap As Image
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class BitmapPrintItemPlaceHolder
  Inherits BitmapPrintItem
  Public Property PlaceHolder As BitmapPlaceHolderEnum
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class BitmapPrintItemAttributeName
  Inherits BitmapPrintItem
  Public Property AttributeKey As String
End Class

''' <summary>
''' Abstract base for mask items; a mask item can be serialized through a PrintMaskItem reference
''' only because of the XmlInclude entries.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog"), _
 XmlInclude(GetType(TextPrintMaskItem)), _
 XmlInclude(GetType(BitmapPrintMaskItem))> _
Public MustInherit Class PrintMaskItem
  Public Property Location As Coordinates
  ''' <summary>
  ''' Size reuses the Coordinates type, so its X and Y carry the two extents, not a position.
  ''' </summary>
  Public Property Size As Coordinates
  ''' <summary>
  ''' Angle has no Specified flag and is always written, so an item whose Angle is never set is
  ''' written with an angle of 0.
  ''' </summary>
  Public Property Angle As Decimal
  Public Property Frame As Frame
  Public Property Usage As PrintMaskUsageEnum
End Class

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class BitmapPrintMaskItem
  Inherits PrintMaskItem
  ''' <summary>
  ''' Declared as the abstract BitmapPrintItem, so the written element carries xsi:type naming the
  ''' fixed, placeholder or attribute-name variant.
  ''' </summary>
  Public Property BitmapPrintItem As BitmapPrintItem
End Class
