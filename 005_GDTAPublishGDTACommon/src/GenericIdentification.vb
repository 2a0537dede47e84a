Imports System.Xml.Serialization

''' <summary>
''' Catch-all identification described by the Type and SubType strings. Nothing here restricts their
''' values or requires ExternalId.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class GenericIdentification
    Inherits Identification

    ''' <summary>
    ''' These four strings are stored and written independently. Setting one never clears or changes
    ''' another.
    ''' </summary>
    Private identificatorField As String

    Private typeField As String

    Private subTypeField As String

    Private externalIdField As String

    ''' <summary>
    ''' Identificator is not tied to Type or SubType. The serializer omits its element when it is
    ''' null and writes an empty element when it is empty.
    ''' </summary>
    Public Property Identificator() As String
        Get
            Return Me.identificatorField
        End Get
        Set
            Me.identificatorField = value
        End Set
    End Property

    ''' <summary>
    ''' Type is free text. No enum or list limits it, so a misspelled value is serialized as given.
    ''' </summary>
    Public Property Type() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property

    ''' <summary>
    ''' SubType can be set without Type, and Type without SubType. Nothing here checks that one fits
    ''' the other.
    ''' </summary>
    Public Property SubType() As String
        Get
            Return Me.subTypeField
        End Get
        Set
            Me.subTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' With no Specified flag or IsNullable setting, a null ExternalId drops its element, and an
    ''' empty string is still written.
    ''' </summary>
    Public Property ExternalId() As String
        Get
            Return Me.externalIdField
        End Get
        Set
            Me.externalIdField = value
        End Set
    End Property
End Class
