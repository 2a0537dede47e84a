' Describes one ticket in a sales order: its ID, identification media, whether it is booked
' without a data carrier, a permission serial number, the holder contact, attributes and order
' state history. The holder is typed as the abstract Contact, so any Contact subtype in Contact's
' XmlInclude list can be attached and is serialized with xsi:type. No value is checked; each
' property stores its field directly.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class TicketItem
    
    Private idField As String
    
    ''' <summary>
    ''' Nothing omits the Identifications wrapper, while an empty array writes it empty; items go
    ''' into the common namespace.
    ''' </summary>
    Private identificationsField() As Identification
    
    ''' <summary>
    ''' A plain Boolean without a Specified flag, so it is always written, as False when unset,
    ''' whether or not Identifications is filled.
    ''' </summary>
    Private isBookingWithoutDatacarrierField As Boolean
    
    Private permissionSerialNumberField As String
    
    ''' <summary>
    ''' Must hold a derived instance since Contact is MustInherit; Nothing omits the element.
    ''' </summary>
    Private contactField As Contact
    
    Private attributesField() As Attribute
    
    Private orderStateHistoriesField() As OrderStateHistory
    
    Public Property Id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property Identifications() As Identification()
        Get
            Return Me.identificationsField
        End Get
        Set
            Me.identificationsField = value
        End Set
    End Property
    
    Public Property IsBookingWithoutDatacarrier() As Boolean
        Get
            Return Me.isBookingWithoutDatacarrierField
        End Get
        Set
            Me.isBookingWithoutDatacarrierField = value
        End Set
    End Property
    
    Public Property PermissionSerialNumber() As String
        Get
            Return Me.permissionSerialNumberField
        End Get
        Set
            Me.permissionSerialNumberField = value
        End Set
    End Property
    
    Public Property Contact() As Contact
        Get
            Return Me.contactField
        End Get
        Set
            Me.contactField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Attribute items are written in the common namespace like the Identification items. The
    ''' OrderStateHistory items below have no Namespace setting and keep the enclosing one.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property Attributes() As [Attribute]()
        Get
            Return Me.attributesField
        End Get
        Set
            Me.attributesField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property OrderStateHistories() As OrderStateHistory()
        Get
            Return Me.orderStateHistoriesField
        End Get
        Set
            Me.orderStateHistoriesField = value
        End Set
    End Property
End Class
