' An OrderItem for tickets that adds a validity start, a depot-ticket flag, a Value object and an
' array of TicketItem entries. It keeps everything OrderItem carries, including nested items. It
' reaches the XML as an OrderItem subtype marked with xsi:type, because OrderItem lists it in
' XmlInclude.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class TicketOrderItem
    Inherits OrderItem

    Private validFromField As Date

    Private validFromFieldSpecified As Boolean

    Private isDepotTicketField As Boolean

    Private valueField As Value

    Private ticketItemsField() As TicketItem

    ''' <summary>
    ''' ValidFrom has no date DataType, so it is written as a full xs:dateTime, and only when
    ''' ValidFromSpecified is True.
    ''' </summary>
    Public Property ValidFrom() As Date
        Get
            Return Me.validFromField
        End Get
        Set
            Me.validFromField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValidFromSpecified() As Boolean
        Get
            Return Me.validFromFieldSpecified
        End Get
        Set
            Me.validFromFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' IsDepotTicket has no Specified flag, so it is always written, as false unless set.
    ''' </summary>
    Public Property IsDepotTicket() As Boolean
        Get
            Return Me.isDepotTicketField
        End Get
        Set
            Me.isDepotTicketField = value
        End Set
    End Property

    Public Property Value() As Value
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing entries in TicketItems are skipped on serialization because IsNullable is False, and
    ''' a Nothing array omits the wrapper element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)>  _
    Public Property TicketItems() As TicketItem()
        Get
            Return Me.ticketItemsField
        End Get
        Set
            Me.ticketItemsField = value
        End Set
    End Property
End Class
