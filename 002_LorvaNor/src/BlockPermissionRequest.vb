' Defines the XML data contracts for blocking a permission, together with the typed attributes and
' the usage history that hang off permissions. BlockPermissionCallItem is the request item, and
' its Attributes array holds Attribute objects. Each Attribute's Value is one of the concrete
' AttributeValue subclasses, and HistoryEntry is the abstract base of the history records. All
' types are plain property bags that XmlSerializer reads and writes: value-type members that may
' be absent are paired with an XmlIgnore'd Specified flag, and polymorphic members depend on
' XmlInclude so that the subtype travels as xsi:type. A caller must set a value and then its
' Specified flag before serializing, or the value is not sent.
Imports System
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Request item that names a permission by serial number and describes the block: an optional
''' validity window, a reason, a start date and four gate actions at check-in and check-out. Every
''' member except PermissionSerialNumber and Attributes is a value type paired with a Specified
''' flag. A fresh instance with only PermissionSerialNumber set therefore serializes to that single
''' element. Setting BlockingReason without also setting BlockingReasonSpecified = True sends no
''' reason at all.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/permission")>  _ 
Public Class BlockPermissionCallItem
    
    ''' <summary>
    ''' Nothing leaves the element out of the XML, while an empty string still writes an empty
    ''' element.
    ''' </summary>
    Private permissionSerialNumberField As String
    
    ''' <summary>
    ''' Holds Date.MinValue until assigned; the value is sent only when ValidityStartDateSpecified
    ''' is True.
    ''' </summary>
    Private validityStartDateField As Date
    
    ''' <summary>
    ''' XmlSerializer finds this flag by the name pattern member plus Specified. While it is False,
    ''' the ValidityStartDate element is left out of the XML. On deserialization it becomes True
    ''' only when that element is present, so readers should test it before using the date.
    ''' </summary>
    Private validityStartDateFieldSpecified As Boolean
    
    ''' <summary>
    ''' Independent of the start date: either end of the window can be sent alone, and nothing here
    ''' checks that the end comes after the start.
    ''' </summary>
    Private validityEndDateField As Date
    
    Private validityEndDateFieldSpecified As Boolean
    
    ''' <summary>
    ''' Nothing omits the Attributes wrapper element entirely, whereas an empty array writes an
    ''' empty wrapper.
    ''' </summary>
    Private attributesField() As Attribute
    
    ''' <summary>
    ''' Holds the numeric value 0 of BlockingReasonEnum until assigned, so only
    ''' BlockingReasonSpecified distinguishes "no reason given" from that value.
    ''' </summary>
    Private blockingReasonField As BlockingReasonEnum
    
    Private blockingReasonFieldSpecified As Boolean
    
    ''' <summary>
    ''' Written as a full xs:dateTime with the time of day, unlike DateAttributeValue, which keeps
    ''' only the date.
    ''' </summary>
    Private blockingStartDateField As Date
    
    Private blockingStartDateFieldSpecified As Boolean
    
    ''' <summary>
    ''' False is a real value here. With PullCardInAtCheckInSpecified True the element is sent as
    ''' false, and with the flag False the element is absent. The flag therefore separates an
    ''' explicit no from no instruction at all.
    ''' </summary>
    Private pullCardInAtCheckInField As Boolean
    
    Private pullCardInAtCheckInFieldSpecified As Boolean
    
    Private pullCardInAtCheckOutField As Boolean
    
    Private pullCardInAtCheckOutFieldSpecified As Boolean
    
    ''' <summary>
    ''' Same three states as the pull-card pair: omitted, explicit true or explicit false.
    ''' </summary>
    Private closeBarrierAtCheckInField As Boolean
    
    Private closeBarrierAtCheckInFieldSpecified As Boolean
    
    Private closeBarrierAtCheckOutField As Boolean
    
    Private closeBarrierAtCheckOutFieldSpecified As Boolean
    
    Public Property PermissionSerialNumber() As String
        Get
            Return Me.permissionSerialNumberField
        End Get
        Set
            Me.permissionSerialNumberField = value
        End Set
    End Property
    
    Public Property ValidityStartDate() As Date
        Get
            Return Me.validityStartDateField
        End Get
        Set
            Me.validityStartDateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML; without it, the flag would be written as an
    ''' extra element of its own.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValidityStartDateSpecified() As Boolean
        Get
            Return Me.validityStartDateFieldSpecified
        End Get
        Set
            Me.validityStartDateFieldSpecified = value
        End Set
    End Property
    
    Public Property ValidityEndDate() As Date
        Get
            Return Me.validityEndDateField
        End Get
        Set
            Me.validityEndDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValidityEndDateSpecified() As Boolean
        Get
            Return Me.validityEndDateFieldSpecified
        End Get
        Set
            Me.validityEndDateFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each item is written as an Attribute element in the common namespace, inside an Attributes
    ''' wrapper that stays in the permission namespace. IsNullable false means Nothing items are not
    ''' written as nil elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property Attributes() As Attribute()
        Get
            Return Me.attributesField
        End Get
        Set
            Me.attributesField = value
        End Set
    End Property
    
    Public Property BlockingReason() As BlockingReasonEnum
        Get
            Return Me.blockingReasonField
        End Get
        Set
            Me.blockingReasonField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BlockingReasonSpecified() As Boolean
        Get
            Return Me.blockingReasonFieldSpecified
        End Get
        Set
            Me.blockingReasonFieldSpecified = value
        End Set
    End Property
    
    Public Property BlockingStartDate() As Date
        Get
            Return Me.blockingStartDateField
        End Get
        Set
            Me.blockingStartDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BlockingStartDateSpecified() As Boolean
        Get
            Return Me.blockingStartDateFieldSpecified
        End Get
        Set
            Me.blockingStartDateFieldSpecified = value
        End Set
    End Property
    
    Public Property PullCardInAtCheckIn() As Boolean
        Get
            Return Me.pullCardInAtCheckInField
        End Get
        Set
            Me.pullCardInAtCheckInField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PullCardInAtCheckInSpecified() As Boolean
        Get
            Return Me.pullCardInAtCheckInFieldSpecified
        End Get
        Set
            Me.pullCardInAtCheckInFieldSpecified = value
        End Set
    End Property
    
    Public Property PullCardInAtCheckOut() As Boolean
        Get
            Return Me.pullCardInAtCheckOutField
        End Get
        Set
            Me.pullCardInAtCheckOutField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PullCardInAtCheckOutSpecified() As Boolean
        Get
            Return Me.pullCardInAtCheckOutFieldSpecified
        End Get
        Set
            Me.pullCardInAtCheckOutFieldSpecified = value
        End Set
    End Property
    
    Public Property CloseBarrierAtCheckIn() As Boolean
        Get
            Return Me.closeBarrierAtCheckInField
        End Get
        Set
            Me.closeBarrierAtCheckInField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CloseBarrierAtCheckInSpecified() As Boolean
        Get
            Return Me.closeBarrierAtCheckInFieldSpecified
        End Get
        Set
            Me.closeBarrierAtCheckInFieldSpecified = value
        End Set
    End Property
    
    Public Property CloseBarrierAtCheckOut() As Boolean
        Get
            Return Me.closeBarrierAtCheckOutField
        End Get
        Set
            Me.closeBarrierAtCheckOutField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CloseBarrierAtCheckOutSpecified() As Boolean
        Get
            Return Me.closeBarrierAtCheckOutFieldSpecified
        End Get
        Set
            Me.closeBarrierAtCheckOutFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' One typed key/value entry: Key and AttributeTypeId identify it, Name carries per-language
''' labels, and Value holds the typed payload. Only SortOrder has a Specified flag. IsVariable and
''' Category are value types without one, so they are always written, and an unassigned instance
''' sends IsVariable as false.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class Attribute
    
    Private attributeTypeIdField As String
    
    Private nameField() As LocalizedText
    
    Private keyField As String
    
    ''' <summary>
    ''' Declared as the abstract AttributeValue, so it holds one of the subclasses listed on that
    ''' type, and the serializer marks the element with an xsi:type naming that subclass. For
    ''' example, an IntAttributeValue with Value 5 becomes a Value element typed IntAttributeValue
    ''' that contains a Value child of 5.
    ''' </summary>
    Private valueField As AttributeValue
    
    Private isVariableField As Boolean
    
    Private categoryField As AttributeCategoryEnum
    
    Private metaInfoField As String
    
    ''' <summary>
    ''' Maps to xs:unsignedLong, so a negative order cannot be expressed; it is sent only when
    ''' SortOrderSpecified is True.
    ''' </summary>
    Private sortOrderField As ULong
    
    Private sortOrderFieldSpecified As Boolean
    
    Public Property AttributeTypeId() As String
        Get
            Return Me.attributeTypeIdField
        End Get
        Set
            Me.attributeTypeIdField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Written as a Name wrapper with one LocalizedText child per language; Nothing items are
    ''' skipped rather than written as nil.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property Name() As LocalizedText()
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    Public Property Key() As String
        Get
            Return Me.keyField
        End Get
        Set
            Me.keyField = value
        End Set
    End Property
    
    Public Property Value() As AttributeValue
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
    
    Public Property IsVariable() As Boolean
        Get
            Return Me.isVariableField
        End Get
        Set
            Me.isVariableField = value
        End Set
    End Property
    
    Public Property Category() As AttributeCategoryEnum
        Get
            Return Me.categoryField
        End Get
        Set
            Me.categoryField = value
        End Set
    End Property
    
    Public Property MetaInfo() As String
        Get
            Return Me.metaInfoField
        End Get
        Set
            Me.metaInfoField = value
        End Set
    End Property
    
    Public Property SortOrder() As ULong
        Get
            Return Me.sortOrderField
        End Get
        Set
            Me.sortOrderField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SortOrderSpecified() As Boolean
        Get
            Return Me.sortOrderFieldSpecified
        End Get
        Set
            Me.sortOrderFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' One text in one language; an array of these carries the same label in several languages.
''' LanguageCode has no Specified flag, so it is always written alongside Text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class LocalizedText
    
    Private languageCodeField As LanguageCodeEnum
    
    Private textField As String
    
    Public Property LanguageCode() As LanguageCodeEnum
        Get
            Return Me.languageCodeField
        End Get
        Set
            Me.languageCodeField = value
        End Set
    End Property
    
    Public Property Text() As String
        Get
            Return Me.textField
        End Get
        Set
            Me.textField = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base with no members of its own; this XmlInclude list is how XmlSerializer learns the
''' concrete subclasses. Serializing an Attribute whose Value is a subclass missing from the list
''' fails with an InvalidOperationException. When reading, the subclass is chosen from the element's
''' xsi:type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BinaryAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BooleanAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DateAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DateTimeAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DecimalAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(ImageAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(IntAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(LongAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(StringAttributeValue)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(UnsignedLongAttributeValue))>  _ 
Public MustInherit Class AttributeValue
End Class

''' <summary>
''' Wraps a Boolean; Value has no Specified flag, so an unassigned instance still sends false.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class BooleanAttributeValue
    Inherits AttributeValue
    
    Private valueField As Boolean
    
    Public Property Value() As Boolean
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Keeps both date and time, written as xs:dateTime; the Kind of the Date decides whether a Z, a
''' local offset or no zone suffix is written.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class DateTimeAttributeValue
    Inherits AttributeValue
    
    Private valueField As Date
    
    Public Property Value() As Date
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class DateAttributeValue
    Inherits AttributeValue
    
    Private valueField As Date
    
    ''' <summary>
    ''' DataType date makes XmlSerializer write only the calendar part as xs:date, so the time of
    ''' day is dropped. A Date holding 14:30 on some day arrives as that day alone and reads back at
    ''' midnight.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property Value() As Date
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Covers 0 to 18446744073709551615 as xs:unsignedLong; negative numbers need LongAttributeValue
''' instead.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class UnsignedLongAttributeValue
    Inherits AttributeValue
    
    Private valueField As ULong
    
    Public Property Value() As ULong
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Signed 64-bit value written as xs:long, covering the negatives that UnsignedLongAttributeValue
''' cannot hold.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class LongAttributeValue
    Inherits AttributeValue
    
    Private valueField As Long
    
    Public Property Value() As Long
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Written as xs:decimal text, so fractional digits are sent exactly rather than as a binary
''' floating-point approximation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class DecimalAttributeValue
    Inherits AttributeValue
    
    Private valueField As Decimal
    
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Signed 32-bit value written as xs:int; anything beyond plus or minus 2147483647 needs
''' LongAttributeValue.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class IntAttributeValue
    Inherits AttributeValue
    
    Private valueField As Integer
    
    Public Property Value() As Integer
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' A Nothing Value omits the inner element, while an empty string writes it empty.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class StringAttributeValue
    Inherits AttributeValue
    
    Private valueField As String
    
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Raw bytes plus a Mimetype string that tells the receiver how to read them; nothing here checks
''' that the two agree.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class BinaryAttributeValue
    Inherits AttributeValue
    
    Private valueField() As Byte
    
    Private mimetypeField As String
    
    ''' <summary>
    ''' Bytes travel as base64 text at four characters per three bytes, so a 300-byte payload
    ''' becomes 400 characters.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
    Public Property Value() As Byte()
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
    
    Public Property Mimetype() As String
        Get
            Return Me.mimetypeField
        End Get
        Set
            Me.mimetypeField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps an Image object rather than raw bytes, so type and dimensions travel together with the
''' data.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class ImageAttributeValue
    Inherits AttributeValue
    
    Private valueField As Image
    
    Public Property Value() As Image
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Image metadata together with its bytes. Height, Width and Length have no Specified flags and are
''' always written. Nothing here computes them from Data: assigning Data leaves Length at whatever
''' was set, 0 by default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class Image
    
    Private imageTypeField As ImageTypeEnum
    
    Private heightField As ULong
    
    Private widthField As ULong
    
    Private lengthField As ULong
    
    Private dataField() As Byte
    
    Public Property ImageType() As ImageTypeEnum
        Get
            Return Me.imageTypeField
        End Get
        Set
            Me.imageTypeField = value
        End Set
    End Property
    
    Public Property Height() As ULong
        Get
            Return Me.heightField
        End Get
        Set
            Me.heightField = value
        End Set
    End Property
    
    Public Property Width() As ULong
        Get
            Return Me.widthField
        End Get
        Set
            Me.widthField = value
        End Set
    End Property
    
    Public Property Length() As ULong
        Get
            Return Me.lengthField
        End Get
        Set
            Me.lengthField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Base64-encoded like BinaryAttributeValue.Value; Nothing omits the element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
    Public Property Data() As Byte()
        Get
            Return Me.dataField
        End Get
        Set
            Me.dataField = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base of one usage record, holding an Id, the time of use and the kind of use. The two
''' XmlInclude entries let a member typed as HistoryEntry carry AccessHistoryEntry or
''' SalesHistoryEntry items, told apart by xsi:type. UsageTime and Usage have no Specified flags, so
''' both are always written.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/permission"),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(AccessHistoryEntry)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(SalesHistoryEntry))>  _ 
Public MustInherit Class HistoryEntry
    
    Private idField As String
    
    Private usageTimeField As Date
    
    Private usageField As UsageEnum
    
    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    Public Property UsageTime() As Date
        Get
            Return Me.usageTimeField
        End Get
        Set
            Me.usageTimeField = value
        End Set
    End Property
    
    Public Property Usage() As UsageEnum
        Get
            Return Me.usageField
        End Get
        Set
            Me.usageField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds counters and the locations left and entered to a history record. PassageCounter is always
''' written. ReleaseCounter and ChangedPoints are sent only when their Specified flags are True, so
''' a reader must check those flags before relying on their 0 default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/permission")>  _ 
Public Class AccessHistoryEntry
    Inherits HistoryEntry
    
    Private releaseCounterField As ULong
    
    Private releaseCounterFieldSpecified As Boolean
    
    Private passageCounterField As ULong
    
    ''' <summary>
    ''' Each of the four location texts is its own localized array, and a Nothing array omits its
    ''' wrapper element. An entry can therefore name the entered location without naming a left one.
    ''' </summary>
    Private leftLocationNameField() As LocalizedText
    
    Private leftLocationDescriptionField() As LocalizedText
    
    Private enteredLocationNameField() As LocalizedText
    
    Private enteredLocationDescriptionField() As LocalizedText
    
    Private changedPointsField As ULong
    
    Private changedPointsFieldSpecified As Boolean
    
    Public Property ReleaseCounter() As ULong
        Get
            Return Me.releaseCounterField
        End Get
        Set
            Me.releaseCounterField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ReleaseCounterSpecified() As Boolean
        Get
            Return Me.releaseCounterFieldSpecified
        End Get
        Set
            Me.releaseCounterFieldSpecified = value
        End Set
    End Property
    
    Public Property PassageCounter() As ULong
        Get
            Return Me.passageCounterField
        End Get
        Set
            Me.passageCounterField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Items are placed in the common namespace, which matches LocalizedText's own type namespace,
    ''' while the wrapper stays in the permission namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property LeftLocationName() As LocalizedText()
        Get
            Return Me.leftLocationNameField
        End Get
        Set
            Me.leftLocationNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property LeftLocationDescription() As LocalizedText()
        Get
            Return Me.leftLocationDescriptionField
        End Get
        Set
            Me.leftLocationDescriptionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property EnteredLocationName() As LocalizedText()
        Get
            Return Me.enteredLocationNameField
        End Get
        Set
            Me.enteredLocationNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property EnteredLocationDescription() As LocalizedText()
        Get
            Return Me.enteredLocationDescriptionField
        End Get
        Set
            Me.enteredLocationDescriptionField = value
        End Set
    End Property
    
    Public Property ChangedPoints() As ULong
        Get
            Return Me.changedPointsField
        End Get
        Set
            Me.changedPointsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ChangedPointsSpecified() As Boolean
        Get
            Return Me.changedPointsFieldSpecified
        End Get
        Set
            Me.changedPointsFieldSpecified = value
        End Set
    End Property
End Class
