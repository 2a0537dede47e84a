' A business contact that extends GroupContact, and through it Contact, with an additional name,
' an IBAN and a UID. All three are free strings, stored without validation or formatting.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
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

    ''' <summary>
    ''' XmlSerializer takes the element name from the property, so it is written as UID exactly as
    ''' spelled here.
    ''' </summary>
    Public Property UID() As String
        Get
            Return Me.uIDField
        End Get
        Set
            Me.uIDField = value
        End Set
    End Property
End Class
