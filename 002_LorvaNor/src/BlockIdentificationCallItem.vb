' Carries the data for blocking one identification: the identification itself, a reason, a start
' time, and four check-in and check-out flags for card retention and barrier closing. Every
' value-typed member pairs with an XmlIgnore'd Specified flag, so only options the caller
' explicitly marks are serialized and the rest are omitted. No logic runs here; the properties
' store and return their fields.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' Serialized in the contractor messages namespace, with element names taken straight from the
''' property names.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages")>  _
Public Class BlockIdentificationCallItem
    
    ''' <summary>
    ''' The only reference-typed member. When Nothing, no Identification element is written, and no
    ''' check here requires it.
    ''' </summary>
    Private identificationField As Identification
    
    Private blockingReasonField As BlockingReasonEnum
    
    Private blockingReasonFieldSpecified As Boolean
    
    ''' <summary>
    ''' Unlike the date-only fields on the contact types, this field carries no DataType, so it is
    ''' written as a full xs:dateTime including the time of day.
    ''' </summary>
    Private blockingStartDateField As Date
    
    Private blockingStartDateFieldSpecified As Boolean
    
    ''' <summary>
    ''' The four Boolean actions each have their own Specified flag, so each can be sent as True,
    ''' sent as False, or left out. Setting an action without its flag sends nothing.
    ''' </summary>
    Private pullCardInAtCheckInField As Boolean
    
    Private pullCardInAtCheckInFieldSpecified As Boolean
    
    Private pullCardInAtCheckOutField As Boolean
    
    Private pullCardInAtCheckOutFieldSpecified As Boolean
    
    Private closeBarrierAtCheckInField As Boolean
    
    Private closeBarrierAtCheckInFieldSpecified As Boolean
    
    Private closeBarrierAtCheckOutField As Boolean
    
    Private closeBarrierAtCheckOutFieldSpecified As Boolean
    
    Public Property Identification() As Identification
        Get
            Return Me.identificationField
        End Get
        Set
            Me.identificationField = value
        End Set
    End Property
    
    Public Property BlockingReason() As BlockingReasonEnum
        Get
            Return Me.blockingReasonField
        End Get
        Set
            Me.blockingReasonField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer writes BlockingReason only while this is True; when reading, it is set True if
    ''' the element arrived.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BlockingReasonSpecified() As Boolean
        Get
            Return Me.blockingReasonFieldSpecified
        End Get
        Set
            Me.blockingReasonFieldSpecified = value
        End Set
    End Property
    
    Public Property BlockingStartDate() As Date
        Get
            Return Me.blockingStartDateField
        End Get
        Set
            Me.blockingStartDateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Must accompany BlockingStartDate, otherwise the start time is not sent.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BlockingStartDateSpecified() As Boolean
        Get
            Return Me.blockingStartDateFieldSpecified
        End Get
        Set
            Me.blockingStartDateFieldSpecified = value
        End Set
    End Property
    
    Public Property PullCardInAtCheckIn() As Boolean
        Get
            Return Me.pullCardInAtCheckInField
        End Get
        Set
            Me.pullCardInAtCheckInField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Follows the same pattern as the other Specified flags. The check-in and check-out variants
    ''' are independent, so setting one pair leaves the other untouched.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PullCardInAtCheckInSpecified() As Boolean
        Get
            Return Me.pullCardInAtCheckInFieldSpecified
        End Get
        Set
            Me.pullCardInAtCheckInFieldSpecified = value
        End Set
    End Property
    
    Public Property PullCardInAtCheckOut() As Boolean
        Get
            Return Me.pullCardInAtCheckOutField
        End Get
        Set
            Me.pullCardInAtCheckOutField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PullCardInAtCheckOutSpecified() As Boolean
        Get
            Return Me.pullCardInAtCheckOutFieldSpecified
        End Get
        Set
            Me.pullCardInAtCheckOutFieldSpecified = value
        End Set
    End Property
    
    Public Property CloseBarrierAtCheckIn() As Boolean
        Get
            Return Me.closeBarrierAtCheckInField
        End Get
        Set
            Me.closeBarrierAtCheckInField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CloseBarrierAtCheckInSpecified() As Boolean
        Get
            Return Me.closeBarrierAtCheckInFieldSpecified
        End Get
        Set
            Me.closeBarrierAtCheckInFieldSpecified = value
        End Set
    End Property
    
    Public Property CloseBarrierAtCheckOut() As Boolean
        Get
            Return Me.closeBarrierAtCheckOutField
        End Get
        Set
            Me.closeBarrierAtCheckOutField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CloseBarrierAtCheckOutSpecified() As Boolean
        Get
            Return Me.closeBarrierAtCheckOutFieldSpecified
        End Get
        Set
            Me.closeBarrierAtCheckOutFieldSpecified = value
        End Set
    End Property
End Class
