Imports System.Xml.Serialization

''' <summary>
''' DataCarrierDescriptor is serialized as an Identification subtype in the common namespace,
''' through the same XmlType mapping as the other identification classes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class DataCarrierDescriptor
    Inherits Identification

    ''' <summary>
    ''' ChipId and SerialNumber are independent strings. Nothing here requires either one or checks
    ''' one against the other. A null value drops that element from the XML.
    ''' </summary>
    Private chipIdField As String

    Private serialNumberField As String

    ''' <summary>
    ''' A Short with no Specified flag, so it is always written, as 0 when unset. It only holds
    ''' -32768 to 32767.
    ''' </summary>
    Private luhnNumberField As Short

    Public Property ChipId() As String
        Get
            Return Me.chipIdField
        End Get
        Set
            Me.chipIdField = value
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            Return Me.serialNumberField
        End Get
        Set
            Me.serialNumberField = value
        End Set
    End Property

    ''' <summary>
    ''' The setter has no check-digit or range logic of its own. Assigning an Integer outside the
    ''' Short range fails at the caller's conversion, before this setter runs.
    ''' </summary>
    Public Property LuhnNumber() As Short
        Get
            Return Me.luhnNumberField
        End Get
        Set
            Me.luhnNumberField = value
        End Set
    End Property
End Class
