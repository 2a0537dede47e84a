Imports System.Xml.Serialization

''' <summary>
''' This XmlInclude lets a GroupContact-typed member hold a B2BContact. Contact's own list covers
''' Contact-typed members.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(B2BContact)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class GroupContact
    Inherits Contact

    ''' <summary>
    ''' Name and Description have no length or emptiness check. A null value leaves that element out
    ''' of the serialized XML.
    ''' </summary>
    Private nameField As String

    Private descriptionField As String

    ''' <summary>
    ''' B2BContact is registered through XmlInclude, so a GroupContact-typed member holding one
    ''' serializes with its runtime type marked.
    ''' </summary>
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' Description does not depend on Name. Either can be set alone, and neither setter touches the
    ''' other field.
    ''' </summary>
    Public Property Description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property
End Class
