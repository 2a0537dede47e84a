' Records that a contact is blocked, as a date plus a free-text reason held in
' Contact.BlockingInfo.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class BlockingInfo

    Private dateField As Date

    Private reasonField As String

    ''' <summary>
    ''' The brackets let the VB keyword Date serve as the property name, so the element is named
    ''' Date. DataType date drops the time part, and with no Specified flag the date is always
    ''' written, as 0001-01-01 when never set.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set
            Me.dateField = value
        End Set
    End Property

    Public Property Reason() As String
        Get
            Return Me.reasonField
        End Get
        Set
            Me.reasonField = value
        End Set
    End Property
End Class
