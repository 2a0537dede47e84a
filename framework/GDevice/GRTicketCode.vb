''' <summary>
''' One ticket code of a request.
''' </summary>
Public Class GRTicketCode

    Public PermissionSerialNumber As String = ""
    Public PermissionUPID As String = ""
    ' The permission to encode: its ticket code and its last valid day (none when empty)
    Public TicketCode As String = ""
    Public ValidTo As String = ""

End Class

''' <summary>
''' The ticket codes of a request, numbered from 1.
''' </summary>
Public Class GCollectionGRTicketCode
    Implements IEnumerable

    Private ReadOnly m_Items As New List(Of GRTicketCode)

    Public Sub Add(ByVal Item As GRTicketCode)
        m_Items.Add(Item)
    End Sub

    ''' <summary>
    ''' Adds Item at the end; the key and places of a VB Collection are not kept.
    ''' </summary>
    Public Sub Add(ByVal Item As GRTicketCode, ByVal Key As String, ByVal Before As Object, ByVal After As Object)
        m_Items.Add(Item)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As GRTicketCode
        Get
            Return m_Items(Index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Items.GetEnumerator()
    End Function

End Class
