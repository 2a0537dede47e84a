' An Identification subtype for a payment card, carrying a hashed number, a masked number and a
' card type; no field holds a full card number. All three are opaque strings, and this class
' neither computes the hash nor checks the mask.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class HashedCreditCard
    Inherits Identification

    Private hashedNoField As String

    Private maskedNoField As String

    Private cardTypeField As String

    Public Property HashedNo() As String
        Get
            Return Me.hashedNoField
        End Get
        Set
            Me.hashedNoField = value
        End Set
    End Property

    Public Property MaskedNo() As String
        Get
            Return Me.maskedNoField
        End Get
        Set
            Me.maskedNoField = value
        End Set
    End Property

    Public Property CardType() As String
        Get
            Return Me.cardTypeField
        End Get
        Set
            Me.cardTypeField = value
        End Set
    End Property
End Class
