''' <summary>
''' The device manager. Requests are files: the cash desk writes them to GLocalPath\PRINT\WAIT, the
''' print task moves each to PRINT\INPROCESS and its driver keeps the status there. The file
''' GLocalPath\PRINT\PAUSE, while it exists, pauses printing; last control numbers are kept in
''' GLocalPath\PRINT\LastTicketNumber.INI ([company] cash desk=number).
''' </summary>
Public Class GGDevice

    Private Shared ReadOnly m_TracePrintEngine As New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.GTSKPrinting)

    Private Shared ReadOnly Property GB() As GGBasic
        Get
            Return (New GBGlobal).GB
        End Get
    End Property

    Friend Shared Function PrintPath(ByVal Name As String) As String
        Return GB.ConcatDirectoryFile(GB.GLocalPath, "PRINT\" & Name)
    End Function

    ''' <summary>
    ''' Makes the request folders; the framework object must be initialised first.
    ''' </summary>
    Public Function Init() As Boolean
        If GB.GPath = "" Then Return False
        Directory.CreateDirectory(PrintPath("WAIT"))
        Directory.CreateDirectory(PrintPath("INPROCESS"))
        Return True
    End Function

    ''' <summary>
    ''' Loads the oldest readable request of PRINT\WAIT; False when there is none.
    ''' </summary>
    Public Function FindRequestWait(ByRef Request As GRequest) As Boolean
        Dim Files As New List(Of FileInfo)(New DirectoryInfo(PrintPath("WAIT")).GetFiles())
        Files.Sort(Function(a, b) If(a.LastWriteTimeUtc = b.LastWriteTimeUtc, String.CompareOrdinal(a.Name, b.Name), a.LastWriteTimeUtc.CompareTo(b.LastWriteTimeUtc)))
        For Each f As FileInfo In Files
            If FindRequest(f.FullName, Request) Then Return True
        Next
        Return False
    End Function

    Public Function FindRequest(ByVal Path As String, ByRef Request As GRequest) As Boolean
        Request = New GRequest
        Return Request.Load(Path)
    End Function

    ''' <summary>
    ''' Reads the INPROCESS file of the request these keys name into Result.
    ''' </summary>
    Public Function FindRequestInProcess(ByRef CashDeskCode As GBString, ByRef Code As GBString, ByRef LocalPrinterCode As Short, ByRef DistantPrinterCode As Short, ByRef Result As GRequest) As Boolean
        Dim Keys As New GRequest
        Keys.CashDeskCode.Value = CashDeskCode.Value
        Keys.Code.Value = Code.Value
        Keys.LocalPrinterCode = LocalPrinterCode
        Keys.DistantPrinterCode = DistantPrinterCode
        Return FindRequest(Keys.GetFileName("PRINT\INPROCESS"), Result)
    End Function

    Private Function LastTicketNumbers() As GConfig
        Dim Config As New GConfig
        Config.Init(PrintPath("LastTicketNumber.INI"))
        Return Config
    End Function

    Public Function FindLastTicketNumber(ByVal CompanyCode As GBString, ByVal CashDeskCode As GBString, ByRef Last As GLastTicketNumber) As Boolean
        Dim Number As Integer
        If Not LastTicketNumbers().ReadLong(CompanyCode.Value, CashDeskCode.Value, 0, Number) Then Return False
        Last = New GLastTicketNumber
        Last.TicketNumber.Value = Number
        Return True
    End Function

    Public Function SaveLastTicketNumber(ByVal CompanyCode As GBString, ByVal CashDeskCode As GBString, ByVal Number As Integer) As Boolean
        Return LastTicketNumbers().WriteString(CompanyCode.Value, CashDeskCode.Value, CStr(Number))
    End Function

    Public Function GetPausePrint() As Boolean
        Return File.Exists(PrintPath("PAUSE"))
    End Function

    Public Function GetStatus(ByVal Status As GDeclaration.ERequestStatus) As String
        Return Status.ToString()
    End Function

    Public Shared ReadOnly Property TracePrintEngine() As GBasicCS.GTrace
        Get
            Return m_TracePrintEngine
        End Get
    End Property

    ''' <summary>
    ''' Traces Message with the request's file name; a request that keeps its own trace gets the
    ''' line too.
    ''' </summary>
    Public Shared Sub TraceWithRequest(ByVal Level As GBasicCS.TraceLevel, ByVal Message As String, ByVal Request As GRequest)
        m_TracePrintEngine.Print(Level, "{0} <{1}>", Message, Request.BuildFileName())
        If Request.TraceRequest Then Request.AddTraceData(Message)
    End Sub

End Class
