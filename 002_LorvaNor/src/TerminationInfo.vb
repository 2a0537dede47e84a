' Records whether a contact was terminated, when and why; it is nested in Contact.TerminationInfo.
' Terminated has no Specified flag and is always written. The date is date-only and sent only with
' TerminationDateSpecified, and Reason is dropped when Nothing.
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
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class TerminationInfo
    
    ''' <summary>
    ''' Independent of the date, so the class allows Terminated False with a date, or True without
    ''' one.
    ''' </summary>
    Private terminatedField As Boolean
    
    Private terminationDateField As Date
    
    Private terminationDateFieldSpecified As Boolean
    
    Private reasonField As String
    
    Public Property Terminated() As Boolean
        Get
            Return Me.terminatedField
        End Get
        Set
            Me.terminatedField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property TerminationDate() As Date
        Get
            Return Me.terminationDateField
        End Get
        Set
            Me.terminationDateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Must be set True for TerminationDate to appear. On input it records whether the date element
    ''' was present, since a Date itself cannot be Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TerminationDateSpecified() As Boolean
        Get
            Return Me.terminationDateFieldSpecified
        End Get
        Set
            Me.terminationDateFieldSpecified = value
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
