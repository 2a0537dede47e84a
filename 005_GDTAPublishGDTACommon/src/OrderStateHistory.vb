' One recorded change in an order's state: the name of the field, its value as text, when it
' changed, and the client, user and point of sale that made the change. Values of every type
' travel as strings in FieldValue, so a reader has to interpret them according to FieldName.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class OrderStateHistory

    Private fieldNameField As String

    Private fieldValueField As String

    Private changedAtField As Date

    Private changedByClientNameField As String

    Private changedByClientExternalIdField As String

    Private changedByUserNameField As String

    Private changedByPointOfSaleNameField As String

    Public Property FieldName() As String
        Get
            Return Me.fieldNameField
        End Get
        Set
            Me.fieldNameField = value
        End Set
    End Property

    Public Property FieldValue() As String
        Get
            Return Me.fieldValueField
        End Get
        Set
            Me.fieldValueField = value
        End Set
    End Property

    ''' <summary>
    ''' ChangedAt is a full xs:dateTime with no Specified flag, so it is always written, and an
    ''' entry where it was never set carries DateTime.MinValue.
    ''' </summary>
    Public Property ChangedAt() As Date
        Get
            Return Me.changedAtField
        End Get
        Set
            Me.changedAtField = value
        End Set
    End Property

    ''' <summary>
    ''' The change source is split into independent name fields plus an external client id. Any of
    ''' them may be Nothing, and is then omitted.
    ''' </summary>
    Public Property ChangedByClientName() As String
        Get
            Return Me.changedByClientNameField
        End Get
        Set
            Me.changedByClientNameField = value
        End Set
    End Property

    Public Property ChangedByClientExternalId() As String
        Get
            Return Me.changedByClientExternalIdField
        End Get
        Set
            Me.changedByClientExternalIdField = value
        End Set
    End Property

    Public Property ChangedByUserName() As String
        Get
            Return Me.changedByUserNameField
        End Get
        Set
            Me.changedByUserNameField = value
        End Set
    End Property

    Public Property ChangedByPointOfSaleName() As String
        Get
            Return Me.changedByPointOfSaleNameField
        End Get
        Set
            Me.changedByPointOfSaleNameField = value
        End Set
    End Property
End Class
