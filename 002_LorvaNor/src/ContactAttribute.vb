' Stores one free-form key/value pair for Contact.Attributes. Both parts are unvalidated strings,
' and either is omitted from the XML when Nothing.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' Nothing here ties AttributeKey to AttributeValue or rejects an empty key, so such values are
''' accepted as they are.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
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
