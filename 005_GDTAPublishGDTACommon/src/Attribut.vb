' Defines two XML-serializable data holders. ImageAttributeValue extends AttributeValue so that an
' attribute's value can carry an Image, and Image stores an image type, height, width, length and
' a raw byte payload. Neither type validates anything. Nothing here ties Length, Height or Width
' to the real size of Data, so the numbers and the bytes can disagree. XmlSerializer creates
' instances through the public parameterless constructors and reads and writes them through the
' property accessors in the common namespace.
Imports System.Security.Cryptography
Imports System.Xml.Serialization

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class ImageAttributeValue
    Inherits AttributeValue

    ''' <summary>
    ''' Holds Nothing until set. XmlSerializer then writes no Value element, and reading XML without
    ''' one leaves it Nothing.
    ''' </summary>
    Private valueField As Image

    Public Property Value() As Image
        Get
            Return Me.valueField
        End Get
        Set(value As Image)
            Me.valueField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Bilddaten
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")> _
Public Class Image

    Private imageTypeField As ImageTypeEnum

    ''' <summary>
    ''' Height, Width and Length are unsigned 64-bit values, so negative numbers cannot be stored,
    ''' and XML text with a minus sign in these elements fails deserialization.
    ''' </summary>
    Private heightField As ULong

    Private widthField As ULong

    Private lengthField As ULong

    Private dataField() As Byte

    Public Property ImageType() As ImageTypeEnum
        Get
            Return Me.imageTypeField
        End Get
        Set(value As ImageTypeEnum)
            Me.imageTypeField = value
        End Set
    End Property

    Public Property Height() As ULong
        Get
            Return Me.heightField
        End Get
        Set(value As ULong)
            Me.heightField = value
        End Set
    End Property

    Public Property Width() As ULong
        Get
            Return Me.widthField
        End Get
        Set(value As ULong)
            Me.widthField = value
        End Set
    End Property

    Public Property Length() As ULong
        Get
            Return Me.lengthField
        End Get
        Set(value As ULong)
            Me.lengthField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer writes the byte array as base64 text inside one Data element and decodes it
    ''' back to bytes on read. A Nothing array writes no element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> _
    Public Property Data() As Byte()
        Get
            Return Me.dataField
        End Get
        Set(value As Byte())
            Me.dataField = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class
