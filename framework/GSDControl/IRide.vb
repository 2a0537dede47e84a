''' <summary>
''' A ride of the access control, as the ride contracts see it.
''' </summary>
Public Interface IRide

    ' How the rides of a contract customer are invoiced
    Enum RideForInvoicingModeEnum
        emByDay = 0
        emByTicket = 1
    End Enum

End Interface
