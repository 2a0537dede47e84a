' Extends GroupContact, and through it Contact, with three optional string fields for business
' contacts. All three are plain stores, written after the inherited elements and omitted when
' Nothing.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' GroupContact's XmlInclude lets a B2BContact travel wherever a GroupContact or Contact is
''' expected, tagged with xsi:type. Contact also lists it directly.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class B2BContact
    Inherits GroupContact
    
    Private additionalNameField As String
    
    Private ibanField As String
    
    Private uIDField As String
    
    Public Property AdditionalName() As String
        Get
            Return Me.additionalNameField
        End Get
        Set
            Me.additionalNameField = value
        End Set
    End Property
    
    Public Property Iban() As String
        Get
            Return Me.ibanField
        End Get
        Set
            Me.ibanField = value
        End Set
    End Property
    
    Public Property UID() As String
        Get
            Return Me.uIDField
        End Get
        Set
            Me.uIDField = value
        End Set
    End Property
End Class
