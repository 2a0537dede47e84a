''' <summary>
''' The request status a device outcome stands for, with its text: a status as such, a coder
''' result (CO_ERROR) or an exception of the device layer.
''' </summary>
Public Class DevStatusAndInfo

    Private ReadOnly m_Code As ERequestStatus
    ''' <summary>
    ''' Stays "" unless a constructor supplies a text, and ToString then shows only the status.
    ''' </summary>
    Private ReadOnly m_Info As String = ""

    Public Sub New(ByVal Code As ERequestStatus)
        m_Code = Code
    End Sub

    Public Sub New(ByVal Code As ERequestStatus, ByVal Info As String)
        m_Code = Code
        m_Info = Info
    End Sub

    ''' <summary>
    ''' A refused command gives the status of its code, a lost link "not online", anything else a
    ''' print error.
    ''' </summary>
    Public Sub New(ByVal ex As Exception)
        m_Info = ex.Message
        ' A refused command carries a coder result code, which goes through the same table as the
        ' CO_ERROR constructor.
        If TypeOf ex Is KDLibException Then
            m_Code = StatusOf(CType(ex, KDLibException).Code)
        ElseIf TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is TimeoutException Then
            m_Code = ERequestStatus.krPrinterNotOnLine
        Else
            m_Code = ERequestStatus.PrintError
        End If
    End Sub

    Public Sub New(ByVal rc As CO_ERROR)
        m_Code = StatusOf(rc)
        ' Success keeps Info empty. Any other result records its enum name followed by its number
        ' in parentheses.
        If rc <> CO_ERROR.CO_ERROR_None Then m_Info = rc.ToString() & " (" & CInt(rc) & ")"
    End Sub

    Public ReadOnly Property Code() As ERequestStatus
        Get
            Return m_Code
        End Get
    End Property

    Public ReadOnly Property Info() As String
        Get
            Return m_Info
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Example: krPrinterNotOnLine with Info "Timeout" gives "krPrinterNotOnLine - Timeout".
        Return m_Code.ToString() & If(m_Info = "", "", " - " & m_Info)
    End Function

    Public Shared Sub UpdateRequestWithCoder370Error(ByVal Request As GRequest, ByVal rc As CO_ERROR)
        Dim d As New DevStatusAndInfo(rc)
        ' Both status and text are overwritten, so a CO_ERROR_None result clears an earlier
        ' StatusText to "".
        Request.Status = d.Code
        Request.StatusText = d.Info
    End Sub

    Private Shared Function StatusOf(ByVal rc As CO_ERROR) As ERequestStatus
        Select Case rc
            Case CO_ERROR.CO_ERROR_None
                Return ERequestStatus.krSuccess
            Case CO_ERROR.CO_ERROR_Timeout
                Return ERequestStatus.krPrinterNotOnLine
            Case CO_ERROR.CO_ERROR_CoverOpen
                Return ERequestStatus.CoverOpen
            Case CO_ERROR.CO_ERROR_HeadTemperature
                Return ERequestStatus.krHeadOverHeat
            ' Each result about the ticket supply or the ticket's position counts as a paper
            ' source error.
            Case CO_ERROR.CO_ERROR_SourceEmpty, CO_ERROR.CO_ERROR_NoTicket, CO_ERROR.CO_ERROR_PaperSource, CO_ERROR.CO_ERROR_TicketNotReady, CO_ERROR.CO_ERROR_TicketPosition
                Return ERequestStatus.krPaperSourceError
            Case CO_ERROR.CO_ERROR_NoCard, CO_ERROR.CO_ERROR_CardRead, CO_ERROR.CO_ERROR_NotAuthorized, CO_ERROR.CO_ERROR_CardRecycled
                Return ERequestStatus.krReadingMediaError
            ' Any result not listed here becomes a print error.
            Case Else
                Return ERequestStatus.PrintError
        End Select
    End Function

End Class
