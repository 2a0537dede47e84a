' Defines the XML-serializable data objects for print masks, ticket media, typed attribute
' definitions and time periods, which XmlSerializer turns to and from XML. Each class holds
' private fields behind plain read/write properties with no logic, so anything written to a
' property is stored and later serialized as it stands. Abstract bases list their concrete
' subclasses with XmlInclude, and the serializer records the chosen subclass with an xsi:type
' attribute and uses it again on reading. Optional value-typed members are paired with an
' XmlIgnore'd Specified flag that decides whether the value is written. Time-period nodes link to
' other periods by Id strings rather than by object references.
Imports GBasic

''' <summary>
''' Top-level description of one print mask: identity, localized names and descriptions, overall
''' dimensions, a printer type and the ordered items placed on it. Serializable also allows
''' formatter-based serialization, DebuggerStepThrough makes the debugger step over the accessors,
''' and DesignerCategory("code") makes the IDE open the class as code rather than in a designer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class PrintMask

    ''' <summary>
    ''' A null Id is left out of the XML entirely, because string members without IsNullable are
    ''' skipped when null.
    ''' </summary>
    Private idField As String

    ''' <summary>
    ''' Localized names, written as a wrapper element with one child per entry; a null array leaves
    ''' the wrapper out.
    ''' </summary>
    Private nameField() As LocalizedText

    ''' <summary>
    ''' Held as plain text, not as a reference to another PrintMask, so nothing in this class looks
    ''' up or validates the mask it names.
    ''' </summary>
    Private basePrintMaskField As String

    Private descriptionField() As LocalizedText

    ''' <summary>
    ''' Decimal has no Specified partner here, so the width is always written, as 0 when never set;
    ''' no unit is stored alongside it.
    ''' </summary>
    Private widthField As Decimal

    ''' <summary>
    ''' Always written like Width, including 0 when unset.
    ''' </summary>
    Private heightField As Decimal

    Private printerTypeField As String

    ''' <summary>
    ''' Elements are declared as the abstract PrintMaskItem, so each entry must be a concrete
    ''' TextPrintMaskItem or BitmapPrintMaskItem instance; the serializer tags each one with
    ''' xsi:type.
    ''' </summary>
    Private printMaskItemsField() As PrintMaskItem

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    ''' <summary>
    ''' The LocalizedText children are qualified with the same namespace that AttributeType and
    ''' TimePeriod use for their own LocalizedText items, not with PrintMask's namespace, so a
    ''' localized text looks the same in XML whichever object owns it. With IsNullable false, null
    ''' entries are skipped on writing, and reading such XML back gives a shorter array.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.nameField = value
        End Set
    End Property

    Public Property BasePrintMask() As String
        Get
            Return Me.basePrintMaskField
        End Get
        Set(ByVal value As String)
            Me.basePrintMaskField = value
        End Set
    End Property

    ''' <summary>
    ''' Same item namespace and null-skipping rule as Name; descriptions are kept separate from
    ''' names.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.descriptionField = value
        End Set
    End Property

    Public Property Width() As Decimal
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Decimal)
            Me.widthField = value
        End Set
    End Property

    Public Property Height() As Decimal
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Decimal)
            Me.heightField = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as free text with no validation here.
    ''' </summary>
    Public Property PrinterType() As String
        Get
            Return Me.printerTypeField
        End Get
        Set(ByVal value As String)
            Me.printerTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' No namespace override, so the item elements take PrintMask's own namespace; null entries are
    ''' dropped when written, so indexes after reading can shift compared with the array in memory.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property PrintMaskItems() As PrintMaskItem()
        Get
            Return Me.printMaskItemsField
        End Get
        Set(ByVal value() As PrintMaskItem)
            Me.printMaskItemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base for everything placed on a mask, holding placement, rotation, frame and usage. The
''' two XmlInclude attributes are what let the serializer write and read the subclasses through
''' PrintMaskItem-typed members; a new subclass that is not listed here makes serialization fail
''' with an InvalidOperationException.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TextPrintMaskItem)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BitmapPrintMaskItem)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public MustInherit Class PrintMaskItem

    ''' <summary>
    ''' Position of the item; a null value writes no element and reads back as Nothing.
    ''' </summary>
    Private locationField As Coordinates

    ''' <summary>
    ''' The size reuses the X/Y pair type, so X and Y carry the two extents instead of a point.
    ''' </summary>
    Private sizeField As Coordinates

    ''' <summary>
    ''' Always written, 0 when unset; the unit of the angle is not fixed by this class.
    ''' </summary>
    Private angleField As Decimal

    ''' <summary>
    ''' Optional frame; Nothing means no Frame element, which the consumer has to tell apart from a
    ''' frame with a null color.
    ''' </summary>
    Private frameField As Frame

    ''' <summary>
    ''' Enum values are always written, so an unset usage is serialized as the enum's zero value
    ''' instead of being left out.
    ''' </summary>
    Private usageField As PrintMaskUsageEnum

    Public Property Location() As Coordinates
        Get
            Return Me.locationField
        End Get
        Set(ByVal value As Coordinates)
            Me.locationField = value
        End Set
    End Property

    Public Property Size() As Coordinates
        Get
            Return Me.sizeField
        End Get
        Set(ByVal value As Coordinates)
            Me.sizeField = value
        End Set
    End Property

    Public Property Angle() As Decimal
        Get
            Return Me.angleField
        End Get
        Set(ByVal value As Decimal)
            Me.angleField = value
        End Set
    End Property

    Public Property Frame() As Frame
        Get
            Return Me.frameField
        End Get
        Set(ByVal value As Frame)
            Me.frameField = value
        End Set
    End Property

    Public Property Usage() As PrintMaskUsageEnum
        Get
            Return Me.usageField
        End Get
        Set(ByVal value As PrintMaskUsageEnum)
            Me.usageField = value
        End Set
    End Property
End Class

''' <summary>
''' Pair of decimals shared by Location and Size; both coordinates are always written, so a missing
''' pair is only possible by leaving the whole Coordinates object Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class Coordinates

    Private xField As Decimal

    Private yField As Decimal

    Public Property X() As Decimal
        Get
            Return Me.xField
        End Get
        Set(ByVal value As Decimal)
            Me.xField = value
        End Set
    End Property

    Public Property Y() As Decimal
        Get
            Return Me.yField
        End Get
        Set(ByVal value As Decimal)
            Me.yField = value
        End Set
    End Property
End Class

''' <summary>
''' Wrapper around a single color; it exists so that a frame can be present or absent (Nothing)
''' independently of its color.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class Frame

    Private frameColorField As Color

    Public Property FrameColor() As Color
        Get
            Return Me.frameColorField
        End Get
        Set(ByVal value As Color)
            Me.frameColorField = value
        End Set
    End Property
End Class

''' <summary>
''' RGB color with one Byte per channel and no alpha; an XML value outside 0 to 255 cannot be read
''' into these fields and makes deserialization fail.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class Color

    Private rField As Byte

    Private gField As Byte

    Private bField As Byte

    Public Property R() As Byte
        Get
            Return Me.rField
        End Get
        Set(ByVal value As Byte)
            Me.rField = value
        End Set
    End Property

    Public Property G() As Byte
        Get
            Return Me.gField
        End Get
        Set(ByVal value As Byte)
            Me.gField = value
        End Set
    End Property

    Public Property B() As Byte
        Get
            Return Me.bField
        End Get
        Set(ByVal value As Byte)
            Me.bField = value
        End Set
    End Property
End Class

''' <summary>
''' Mask item whose content is one bitmap source; placement, angle, frame and usage come from
''' PrintMaskItem.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class BitmapPrintMaskItem
    Inherits PrintMaskItem

    ''' <summary>
    ''' Typed as the abstract BitmapPrintItem; the concrete variant (attribute key, fixed bitmap or
    ''' placeholder) is chosen when set and recorded through xsi:type.
    ''' </summary>
    Private bitmapPrintItemField As BitmapPrintItem

    Public Property BitmapPrintItem() As BitmapPrintItem
        Get
            Return Me.bitmapPrintItemField
        End Get
        Set(ByVal value As BitmapPrintItem)
            Me.bitmapPrintItemField = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract, member-less base whose only role is to select the bitmap source by subtype; the three
''' XmlInclude attributes list every variant the serializer can read or write through this type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BitmapPrintItemAttributeName)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BitmapPrintItemFixBitmap)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BitmapPrintItemPlaceHolder)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public MustInherit Class BitmapPrintItem
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class BitmapPrintItemAttributeName
    Inherits BitmapPrintItem

    ''' <summary>
    ''' Key text naming the attribute for the bitmap; stored without any check against a known set
    ''' of keys.
    ''' </summary>
    Private attributeKeyField As String

    Public Property AttributeKey() As String
        Get
            Return Me.attributeKeyField
        End Get
        Set(ByVal value As String)
            Me.attributeKeyField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class BitmapPrintItemPlaceHolder
    Inherits BitmapPrintItem

    ''' <summary>
    ''' Always written because it is an enum value type; unset means the enum's zero value.
    ''' </summary>
    Private placeHolderField As BitmapPlaceHolderEnum

    Public Property PlaceHolder() As BitmapPlaceHolderEnum
        Get
            Return Me.placeHolderField
        End Get
        Set(ByVal value As BitmapPlaceHolderEnum)
            Me.placeHolderField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class BitmapPrintItemFixBitmap
    Inherits BitmapPrintItem

    ''' <summary>
    ''' The fixed image is held directly in this object rather than referenced by key, so it travels
    ''' inside the serialized mask.
    ''' </summary>
    Private bitmapField As Image

    Public Property Bitmap() As Image
        Get
            Return Me.bitmapField
        End Get
        Set(ByVal value As Image)
            Me.bitmapField = value
        End Set
    End Property
End Class

''' <summary>
''' Mask item that prints text: a list of text pieces plus the font, color, alignment, format flags
''' and a height that apply to that list. These settings sit on the item, not on each text piece.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class TextPrintMaskItem
    Inherits PrintMaskItem

    ''' <summary>
    ''' Entries are abstract TextPrintItem objects, so each must be one of the three concrete text
    ''' variants listed on TextPrintItem.
    ''' </summary>
    Private textPrintItemsField() As TextPrintItem

    Private fontField As Font

    Private textColorField As Color

    ''' <summary>
    ''' Alignment and LineAlignment use the same enum, so both can take the same set of values.
    ''' </summary>
    Private alignmentField As StringAlignmentEnum

    Private lineAlignmentField As StringAlignmentEnum

    ''' <summary>
    ''' Flags are kept as a list of separate enum values, one XML element each, rather than as one
    ''' combined bit value; combining them is left to whoever consumes the item.
    ''' </summary>
    Private stringFormatFlagsField() As StringFormatFlagEnum

    ''' <summary>
    ''' Separate from the Size inherited from PrintMaskItem; both are stored and serialized
    ''' independently, and nothing here keeps them consistent.
    ''' </summary>
    Private heightField As Decimal

    ''' <summary>
    ''' Item element names come from the concrete subclasses' type names through xsi:type; null
    ''' entries are dropped on writing.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property TextPrintItems() As TextPrintItem()
        Get
            Return Me.textPrintItemsField
        End Get
        Set(ByVal value() As TextPrintItem)
            Me.textPrintItemsField = value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return Me.fontField
        End Get
        Set(ByVal value As Font)
            Me.fontField = value
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return Me.textColorField
        End Get
        Set(ByVal value As Color)
            Me.textColorField = value
        End Set
    End Property

    Public Property Alignment() As StringAlignmentEnum
        Get
            Return Me.alignmentField
        End Get
        Set(ByVal value As StringAlignmentEnum)
            Me.alignmentField = value
        End Set
    End Property

    Public Property LineAlignment() As StringAlignmentEnum
        Get
            Return Me.lineAlignmentField
        End Get
        Set(ByVal value As StringAlignmentEnum)
            Me.lineAlignmentField = value
        End Set
    End Property

    ''' <summary>
    ''' Each flag is written as an element named StringFormatFlag instead of the enum's type name,
    ''' so readers must expect that name.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("StringFormatFlag", IsNullable:=false)>  _
    Public Property StringFormatFlags() As StringFormatFlagEnum()
        Get
            Return Me.stringFormatFlagsField
        End Get
        Set(ByVal value() As StringFormatFlagEnum)
            Me.stringFormatFlagsField = value
        End Set
    End Property

    Public Property Height() As Decimal
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Decimal)
            Me.heightField = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base for one piece of text inside a TextPrintMaskItem, carrying a format string and an
''' optional condition. The three XmlInclude attributes are the only text variants the serializer
''' accepts through this type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TextPrintItemAttributeName)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TextPrintItemFixText)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TextPrintItemPlaceHolder)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public MustInherit Class TextPrintItem

    ''' <summary>
    ''' Stored as given; nothing here applies or checks the format.
    ''' </summary>
    Private formatStringField As String

    ''' <summary>
    ''' Only serialized when ConditionSpecified is True; setting Condition alone does not set that
    ''' flag.
    ''' </summary>
    Private conditionField As TextPrintItemConditionEnum

    ''' <summary>
    ''' XmlSerializer's Specified convention: when False, Condition is not written even if it holds
    ''' a value; on reading, it is set to True only when the Condition element was present. Example:
    ''' Condition set to some value with the flag still False gives XML without Condition, and
    ''' reading it back yields the enum's zero value with the flag False.
    ''' </summary>
    Private conditionFieldSpecified As Boolean

    Public Property FormatString() As String
        Get
            Return Me.formatStringField
        End Get
        Set(ByVal value As String)
            Me.formatStringField = value
        End Set
    End Property

    Public Property Condition() As TextPrintItemConditionEnum
        Get
            Return Me.conditionField
        End Get
        Set(ByVal value As TextPrintItemConditionEnum)
            Me.conditionField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML; it only steers whether Condition is emitted.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ConditionSpecified() As Boolean
        Get
            Return Me.conditionFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.conditionFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Text variant whose content is taken from an attribute identified by key.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class TextPrintItemAttributeName
    Inherits TextPrintItem

    ''' <summary>
    ''' Key text only; no lookup or validation happens in this class.
    ''' </summary>
    Private attributeKeyField As String

    Public Property AttributeKey() As String
        Get
            Return Me.attributeKeyField
        End Get
        Set(ByVal value As String)
            Me.attributeKeyField = value
        End Set
    End Property
End Class

''' <summary>
''' Text variant whose content is selected by a placeholder enum value, always written.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class TextPrintItemPlaceHolder
    Inherits TextPrintItem

    Private placeHolderField As TextPlaceHolderEnum

    Public Property PlaceHolder() As TextPlaceHolderEnum
        Get
            Return Me.placeHolderField
        End Get
        Set(ByVal value As TextPlaceHolderEnum)
            Me.placeHolderField = value
        End Set
    End Property
End Class

''' <summary>
''' Text variant that carries its literal text directly.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class TextPrintItemFixText
    Inherits TextPrintItem

    ''' <summary>
    ''' A null Text writes no element and reads back as Nothing, which is different from an empty
    ''' string.
    ''' </summary>
    Private textField As String

    Public Property Text() As String
        Get
            Return Me.textField
        End Get
        Set(ByVal value As String)
            Me.textField = value
        End Set
    End Property
End Class

''' <summary>
''' Font description: family name, size, a list of styles and the unit the size is measured in.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class Font

    Private nameField As String

    ''' <summary>
    ''' Always written; its meaning depends on Unit, so the two have to be changed together.
    ''' </summary>
    Private sizeField As Decimal

    ''' <summary>
    ''' Styles are kept as a list of enum values rather than combined flags; a null array writes no
    ''' Style element at all.
    ''' </summary>
    Private styleField() As FontStyleEnum

    Private unitField As GraphicsUnitEnum

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property Size() As Decimal
        Get
            Return Me.sizeField
        End Get
        Set(ByVal value As Decimal)
            Me.sizeField = value
        End Set
    End Property

    ''' <summary>
    ''' Each style is written as an element named FontStyle.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("FontStyle", IsNullable:=false)>  _
    Public Property Style() As FontStyleEnum()
        Get
            Return Me.styleField
        End Get
        Set(ByVal value() As FontStyleEnum)
            Me.styleField = value
        End Set
    End Property

    ''' <summary>
    ''' Always written as an enum value; unset means the enum's zero value.
    ''' </summary>
    Public Property Unit() As GraphicsUnitEnum
        Get
            Return Me.unitField
        End Get
        Set(ByVal value As GraphicsUnitEnum)
            Me.unitField = value
        End Set
    End Property
End Class

''' <summary>
''' Ticket media descriptor: identity and localized texts, an abbreviation, a media type, print and
''' erase settings and three yes/no properties. Every Boolean, Decimal and enum here lacks a
''' Specified partner, so all of them are always written.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/catalog")>  _
Public Class TicketMedia

    Private idField As String

    ''' <summary>
    ''' Item namespace matches the one used by PrintMask, as set on the Name property.
    ''' </summary>
    Private nameField() As LocalizedText

    Private descriptionField() As LocalizedText

    Private abbreviationField As String

    Private ticketMediaTypeField As TicketMediaTypeEnum

    ''' <summary>
    ''' No range is enforced on the intensity; any decimal is accepted and serialized.
    ''' </summary>
    Private printIntensityField As Decimal

    Private erasableField As Boolean

    Private fanFoldField As Boolean

    Private symmetricBarcodeField As Boolean

    ''' <summary>
    ''' Written even when Erasable is False, because value types without a Specified flag are always
    ''' emitted, so readers should check Erasable before using it.
    ''' </summary>
    Private eraseIntensityField As Decimal

    ''' <summary>
    ''' Like EraseIntensity, present in the XML regardless of Erasable.
    ''' </summary>
    Private eraseModeField As TicketEraseModeEnum

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.descriptionField = value
        End Set
    End Property

    Public Property Abbreviation() As String
        Get
            Return Me.abbreviationField
        End Get
        Set(ByVal value As String)
            Me.abbreviationField = value
        End Set
    End Property

    Public Property TicketMediaType() As TicketMediaTypeEnum
        Get
            Return Me.ticketMediaTypeField
        End Get
        Set(ByVal value As TicketMediaTypeEnum)
            Me.ticketMediaTypeField = value
        End Set
    End Property

    Public Property PrintIntensity() As Decimal
        Get
            Return Me.printIntensityField
        End Get
        Set(ByVal value As Decimal)
            Me.printIntensityField = value
        End Set
    End Property

    Public Property Erasable() As Boolean
        Get
            Return Me.erasableField
        End Get
        Set(ByVal value As Boolean)
            Me.erasableField = value
        End Set
    End Property

    Public Property FanFold() As Boolean
        Get
            Return Me.fanFoldField
        End Get
        Set(ByVal value As Boolean)
            Me.fanFoldField = value
        End Set
    End Property

    Public Property SymmetricBarcode() As Boolean
        Get
            Return Me.symmetricBarcodeField
        End Get
        Set(ByVal value As Boolean)
            Me.symmetricBarcodeField = value
        End Set
    End Property

    Public Property EraseIntensity() As Decimal
        Get
            Return Me.eraseIntensityField
        End Get
        Set(ByVal value As Decimal)
            Me.eraseIntensityField = value
        End Set
    End Property

    Public Property EraseMode() As TicketEraseModeEnum
        Get
            Return Me.eraseModeField
        End Get
        Set(ByVal value As TicketEraseModeEnum)
            Me.eraseModeField = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base for typed attribute definitions, holding Id, Tag and localized texts. The eleven
''' XmlInclude attributes list every concrete type the serializer accepts through
''' AttributeType-typed members; several subclasses add nothing, so the subtype alone carries the
''' value kind.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(StringAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(ImageAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BooleanAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DecimalAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(IntAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(UnsignedLongAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(LongAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BinaryAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(EnumAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DateAttributeType)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DateTimeAttributeType)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public MustInherit Class AttributeType

    ''' <summary>
    ''' Identifier held as plain text; uniqueness is not checked here.
    ''' </summary>
    Private idField As String

    ''' <summary>
    ''' Additional free-text tag stored next to Id; both are written when non-null.
    ''' </summary>
    Private tagField As String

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

    Public Property Tag() As String
        Get
            Return Me.tagField
        End Get
        Set(ByVal value As String)
            Me.tagField = value
        End Set
    End Property

    ''' <summary>
    ''' No namespace override, so items take this class's own namespace, which is the same one
    ''' PrintMask and TicketMedia set explicitly for their names.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.descriptionField = value
        End Set
    End Property
End Class

''' <summary>
''' Enumerated attribute whose allowed choices are listed as EnumAttributeItem entries.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class EnumAttributeType
    Inherits AttributeType

    ''' <summary>
    ''' Order of entries is kept as given; duplicates are not detected here.
    ''' </summary>
    Private enumAttributeItemsField() As EnumAttributeItem

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property EnumAttributeItems() As EnumAttributeItem()
        Get
            Return Me.enumAttributeItemsField
        End Get
        Set(ByVal value() As EnumAttributeItem)
            Me.enumAttributeItemsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class EnumAttributeItem

    ''' <summary>
    ''' Localized display names for one choice.
    ''' </summary>
    Private nameField() As LocalizedText

    ''' <summary>
    ''' The stored value of the choice; Nothing writes no Value element.
    ''' </summary>
    Private valueField As AttributeValue

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.nameField = value
        End Set
    End Property

    Public Property Value() As AttributeValue
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As AttributeValue)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Unsigned 64-bit attribute with optional inclusive bounds. Each bound is written only when its
''' Specified flag is True; the bounds are stored as given without comparing them to each other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class UnsignedLongAttributeType
    Inherits AttributeType

    ''' <summary>
    ''' Lower bound, meaningful only with MinIncludedSpecified True. Example: MinIncluded 5 with the
    ''' flag False gives XML without a minimum, and reading it back gives MinIncluded 0 with the
    ''' flag False.
    ''' </summary>
    Private minIncludedField As ULong

    ''' <summary>
    ''' Set to True by the serializer only when the MinIncluded element is present in the XML.
    ''' </summary>
    Private minIncludedFieldSpecified As Boolean

    ''' <summary>
    ''' Upper bound, used only when MaxIncludedSpecified is True.
    ''' </summary>
    Private maxIncludedField As ULong

    ''' <summary>
    ''' Setting MaxIncluded does not change this flag; callers set both.
    ''' </summary>
    Private maxIncludedFieldSpecified As Boolean

    Public Property MinIncluded() As ULong
        Get
            Return Me.minIncludedField
        End Get
        Set(ByVal value As ULong)
            Me.minIncludedField = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML by XmlIgnore; it only controls whether MinIncluded is emitted.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinIncludedSpecified() As Boolean
        Get
            Return Me.minIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minIncludedFieldSpecified = value
        End Set
    End Property

    Public Property MaxIncluded() As ULong
        Get
            Return Me.maxIncludedField
        End Get
        Set(ByVal value As ULong)
            Me.maxIncludedField = value
        End Set
    End Property

    ''' <summary>
    ''' Same role for MaxIncluded.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MaxIncludedSpecified() As Boolean
        Get
            Return Me.maxIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxIncludedFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Signed 64-bit counterpart of UnsignedLongAttributeType, with the same Specified rules for its
''' two inclusive bounds.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class LongAttributeType
    Inherits AttributeType

    ''' <summary>
    ''' Lower bound, read as 0 when absent from the XML.
    ''' </summary>
    Private minIncludedField As Long

    ''' <summary>
    ''' True only when a minimum is to be written or was read.
    ''' </summary>
    Private minIncludedFieldSpecified As Boolean

    ''' <summary>
    ''' Upper bound, read as 0 when absent from the XML.
    ''' </summary>
    Private maxIncludedField As Long

    ''' <summary>
    ''' True only when a maximum is to be written or was read.
    ''' </summary>
    Private maxIncludedFieldSpecified As Boolean

    Public Property MinIncluded() As Long
        Get
            Return Me.minIncludedField
        End Get
        Set(ByVal value As Long)
            Me.minIncludedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinIncludedSpecified() As Boolean
        Get
            Return Me.minIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minIncludedFieldSpecified = value
        End Set
    End Property

    Public Property MaxIncluded() As Long
        Get
            Return Me.maxIncludedField
        End Get
        Set(ByVal value As Long)
            Me.maxIncludedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MaxIncludedSpecified() As Boolean
        Get
            Return Me.maxIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxIncludedFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Adds no members; the subtype alone marks the attribute as binary, recorded through xsi:type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class BinaryAttributeType
    Inherits AttributeType
End Class

''' <summary>
''' Adds no members; the subtype alone marks a date attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class DateAttributeType
    Inherits AttributeType
End Class

''' <summary>
''' Adds no members; the subtype alone marks a date-and-time attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class DateTimeAttributeType
    Inherits AttributeType
End Class

''' <summary>
''' Text attribute with an optional pattern.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class StringAttributeType
    Inherits AttributeType

    ''' <summary>
    ''' Stored as text only; it is neither compiled nor applied to values in this class.
    ''' </summary>
    Private regularExpressionField As String

    Public Property RegularExpression() As String
        Get
            Return Me.regularExpressionField
        End Get
        Set(ByVal value As String)
            Me.regularExpressionField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds no members; the subtype alone marks an image attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class ImageAttributeType
    Inherits AttributeType
End Class

''' <summary>
''' Adds no members; the subtype alone marks a Boolean attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class BooleanAttributeType
    Inherits AttributeType
End Class

''' <summary>
''' Decimal attribute with optional inclusive bounds, following the same Specified rules as the
''' integer types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class DecimalAttributeType
    Inherits AttributeType

    ''' <summary>
    ''' Example: MinIncluded 1.5 with MinIncludedSpecified True is written, while the same value
    ''' with the flag False is dropped and reads back as 0.
    ''' </summary>
    Private minIncludedField As Decimal

    Private minIncludedFieldSpecified As Boolean

    ''' <summary>
    ''' Upper bound, emitted only when MaxIncludedSpecified is True.
    ''' </summary>
    Private maxIncludedField As Decimal

    Private maxIncludedFieldSpecified As Boolean

    Public Property MinIncluded() As Decimal
        Get
            Return Me.minIncludedField
        End Get
        Set(ByVal value As Decimal)
            Me.minIncludedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinIncludedSpecified() As Boolean
        Get
            Return Me.minIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minIncludedFieldSpecified = value
        End Set
    End Property

    Public Property MaxIncluded() As Decimal
        Get
            Return Me.maxIncludedField
        End Get
        Set(ByVal value As Decimal)
            Me.maxIncludedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MaxIncludedSpecified() As Boolean
        Get
            Return Me.maxIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxIncludedFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' 32-bit integer attribute with optional inclusive bounds; a bound in the XML outside the Integer
''' range cannot be read into these fields.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class IntAttributeType
    Inherits AttributeType

    ''' <summary>
    ''' Lower bound, read as 0 when absent from the XML.
    ''' </summary>
    Private minIncludedField As Integer

    Private minIncludedFieldSpecified As Boolean

    ''' <summary>
    ''' Upper bound, read as 0 when absent from the XML.
    ''' </summary>
    Private maxIncludedField As Integer

    Private maxIncludedFieldSpecified As Boolean

    Public Property MinIncluded() As Integer
        Get
            Return Me.minIncludedField
        End Get
        Set(ByVal value As Integer)
            Me.minIncludedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinIncludedSpecified() As Boolean
        Get
            Return Me.minIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minIncludedFieldSpecified = value
        End Set
    End Property

    Public Property MaxIncluded() As Integer
        Get
            Return Me.maxIncludedField
        End Get
        Set(ByVal value As Integer)
            Me.maxIncludedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MaxIncludedSpecified() As Boolean
        Get
            Return Me.maxIncludedFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxIncludedFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base for time periods: identity, localized texts and a group id. The nine XmlInclude
''' attributes cover the series types, TimeRange and the Not, Or and And nodes, so any of them can
''' be written and read through TimePeriod-typed members.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(WeekdayTimePeriodSeries)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(YearlyTimePeriodSeries)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DailyTimePeriodSeries)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(MonthlyTimePeriodSeries)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TimePeriodSeriesBase)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TimeRange)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(OrTimePeriodNode)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(NotTimePeriodNode)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(AndTimePeriodNode)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public MustInherit Class TimePeriod

    ''' <summary>
    ''' The value that node types such as NotTimePeriodNode and OrTimePeriodNode store in their
    ''' operand fields to refer to this period.
    ''' </summary>
    Private idField As String

    Private nameField() As LocalizedText

    Private descriptionField() As LocalizedText

    ''' <summary>
    ''' Free-text group identifier; periods are not grouped or checked by this class.
    ''' </summary>
    Private groupIdField As String

    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property Description() As LocalizedText()
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value() As LocalizedText)
            Me.descriptionField = value
        End Set
    End Property

    Public Property GroupId() As String
        Get
            Return Me.groupIdField
        End Get
        Set(ByVal value As String)
            Me.groupIdField = value
        End Set
    End Property
End Class

''' <summary>
''' Node with a single operand, held as the operand's Id string rather than the object, so the XML
''' stays flat and a reader has to find the referenced TimePeriod by Id.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class NotTimePeriodNode
    Inherits TimePeriod

    ''' <summary>
    ''' A null operand id writes no element; nothing here checks that the id exists or that
    ''' references do not form a cycle.
    ''' </summary>
    Private operandIDField As String

    Public Property OperandID() As String
        Get
            Return Me.operandIDField
        End Get
        Set(ByVal value As String)
            Me.operandIDField = value
        End Set
    End Property
End Class

''' <summary>
''' Node with two operands, each held as a TimePeriod Id string; the two ids are kept in the order
''' they were set.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.vendor.example/contractor/dtaservice/v9/common")>  _
Public Class OrTimePeriodNode
    Inherits TimePeriod

    ''' <summary>
    ''' First operand's Id; it is resolved only by whoever evaluates the node.
    ''' </summary>
    Private operand1IDField As String

    ''' <summary>
    ''' Second operand's Id; it may name the same period as Operand1ID, since no check prevents
    ''' that.
    ''' </summary>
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
