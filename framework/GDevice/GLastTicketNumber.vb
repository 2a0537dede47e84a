''' <summary>
''' The last control number issued for one company and cash desk.
''' </summary>
Public Class GLastTicketNumber

    Public TicketNumber As New GBDouble

End Class
