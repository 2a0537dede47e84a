''' <summary>
''' A printer driver: the print task creates one per local printer (GPrinterFactory), calls Init
''' and waits for GetStatus to answer Printed (ready), then hands it requests.
''' </summary>
Public MustInherit Class GPrinterDriver

    Private ReadOnly m_Printer As GPrinter

    Protected Sub New(ByVal Printer As GPrinter)
        m_Printer = Printer
    End Sub

    Public ReadOnly Property Printer() As GPrinter
        Get
            Return m_Printer
        End Get
    End Property

    Public MustOverride Function Init(ByVal bBatch As Boolean, ByRef ErrorMessage As String) As Boolean

    Public MustOverride Function GetStatus() As GDeclaration.ERequestStatus

    ''' <summary>
    ''' Prints the request; StringToPrint receives the driver's error text.
    ''' </summary>
    Public MustOverride Function Edit(ByVal Request As GRequest, ByRef StringToPrint As String) As GDeclaration.ERequestStatus

    ''' <summary>
    ''' Prints the request as a ticket that is not valid (preview), or cancels its medium.
    ''' </summary>
    Public MustOverride Function Cancel(ByVal Request As GRequest) As GDeclaration.ERequestStatus

    ''' <summary>
    ''' Opens the driver's configure-and-test dialog; a driver without one answers False.
    ''' </summary>
    Public Overridable Function ConfigureAndTest() As Boolean
        Return False
    End Function

    Public Overridable Sub Dispose()
    End Sub

End Class

Public Interface IPrinterReadPermission
    Function ReadPermission(ByVal Request As GRequest) As Boolean
    Function GetSerialNumber(ByVal Request As GRequest) As Boolean
    Function EjectCard(ByVal Request As GRequest) As Boolean
End Interface

Public Interface IPrinterRecycle
    Function Recycle(ByVal Request As GRequest) As GDeclaration.ERequestStatus
End Interface

Public Interface IPrinterRental
    Function RentalRead(ByVal Request As GRequest) As GDeclaration.ERequestStatus
    Function RentalWrite(ByVal Request As GRequest) As GDeclaration.ERequestStatus
End Interface

Public Interface IPrinterMonetic
    Function TreatMonetic(ByVal Request As GRequest) As GDeclaration.ERequestStatus
End Interface
