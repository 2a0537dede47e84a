' A single key/value pair attached to a contact through Contact.Attributes. Both parts are free
' strings, and nothing enforces unique keys, so an attributes array may contain the same key more
' than once.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class ContactAttribute

    Private attributeKeyField As String

    Private attributeValueField As String

    Public Property AttributeKey() As String
        Get
            Return Me.attributeKeyField
        End Get
        Set
            Me.attributeKeyField = value
        End Set
    End Property

    Public Property AttributeValue() As String
        Get
            Return Me.attributeValueField
        End Get
        Set
            Me.attributeValueField = value
        End Set
    End Property
End Class
