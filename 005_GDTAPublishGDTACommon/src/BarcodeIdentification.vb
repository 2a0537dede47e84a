Imports System.Xml.Serialization

''' <summary>
''' BarcodeIdentification is serialized as an Identification subtype in the common namespace. A
''' member typed as Identification writes this class only when an XmlInclude for it sits on that
''' base or member.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class BarcodeIdentification
    Inherits Identification

    ''' <summary>
    ''' This is the backing store for Identificator. XmlSerializer leaves the element out when this
    ''' is null. An empty string still writes an empty element.
    ''' </summary>
    Private identificatorField As String

    ''' <summary>
    ''' No Specified flag, so Symbology is always written. An unset barcode sends the enum's default
    ''' member.
    ''' </summary>
    Private symbologyField As BarcodeSymbologyEnum

    ''' <summary>
    ''' The property passes the value straight through with no trimming or format check, so any text
    ''' assigned is written unchanged.
    ''' </summary>
    Public Property Identificator() As String
        Get
            Return Me.identificatorField
        End Get
        Set
            Me.identificatorField = value
        End Set
    End Property

    Public Property Symbology() As BarcodeSymbologyEnum
        Get
            Return Me.symbologyField
        End Get
        Set
            Me.symbologyField = value
        End Set
    End Property
End Class
