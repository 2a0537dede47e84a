' Records whether and when a contact was terminated and why, as the optional TerminationInfo of a
' Contact.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class TerminationInfo

    Private terminatedField As Boolean

    Private terminationDateField As Date

    Private terminationDateFieldSpecified As Boolean

    Private reasonField As String

    ''' <summary>
    ''' Terminated is always serialized, while TerminationDate is written only when
    ''' TerminationDateSpecified is set. The class does not tie them together, so True without a
    ''' date, or a date alongside False, can both occur.
    ''' </summary>
    Public Property Terminated() As Boolean
        Get
            Return Me.terminatedField
        End Get
        Set
            Me.terminatedField = value
        End Set
    End Property

    ''' <summary>
    ''' Only the date part is written, so a time of day set here is lost on a round trip.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property TerminationDate() As Date
        Get
            Return Me.terminationDateField
        End Get
        Set
            Me.terminationDateField = value
        End Set
    End Property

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
