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
    Inherits GGenericCollection(Of GRTicketCode)
End Class
