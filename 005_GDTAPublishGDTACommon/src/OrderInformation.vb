' Wraps one order together with a seller. Either reference may be Nothing, and that element is
' then left out of the XML.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class OrderInformation

    Private orderField As Order

    Private sellerField As Seller

    Public Property Order() As Order
        Get
            Return Me.orderField
        End Get
        Set
            Me.orderField = value
        End Set
    End Property

    Public Property Seller() As Seller
        Get
            Return Me.sellerField
        End Get
        Set
            Me.sellerField = value
        End Set
    End Property

End Class
