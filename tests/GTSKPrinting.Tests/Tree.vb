''' <summary>
''' The tests work in their own copy of the laid-out tree named by G7ROOT (beside it, with the
''' suffix .GTSKPrinting), made afresh at first use; it holds one local printer (code 5) of a
''' type without a driver.
''' </summary>
Friend Module Tree

    Private m_Root As String

    Friend ReadOnly Property Root() As String
        Get
            If m_Root Is Nothing Then
                Dim Source As String = Environment.GetEnvironmentVariable("G7ROOT").TrimEnd("/"c)
                m_Root = Source & ".GTSKPrinting"
                If Directory.Exists(m_Root) Then Directory.Delete(m_Root, True)
                For Each d As String In Directory.GetDirectories(Source, "*", SearchOption.AllDirectories)
                    Directory.CreateDirectory(d.Replace(Source, m_Root))
                Next
                For Each f As String In Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
                    File.Copy(f, f.Replace(Source, m_Root))
                Next
                File.WriteAllText(Path.Combine(m_Root, "Shared", "Printers.INI"), "[Printers]" & vbLf & "Count=1" & vbLf & "[Printer1]" & vbLf & "Workstation=WS1" & vbLf & "LocalPrinterCode=5" & vbLf & "Name=Test" & vbLf & "Type=9" & vbLf)
                Environment.SetEnvironmentVariable("G7ROOT", m_Root)
                Call (New GBGlobal).GB.Init(True)
                Call (New GDevGlobal).GDev.Init()
            End If
            Return m_Root
        End Get
    End Property

    Friend Function PrintDir(ByVal Name As String) As String
        Return Path.Combine(Root, "Local", "PRINT", Name)
    End Function

    ''' <summary>
    ''' Writes a request of cash desk C1 for a printer into a PRINT folder; Lines add or override
    ''' values. Answers the file's path.
    ''' </summary>
    Friend Function WriteRequest(ByVal Folder As String, ByVal Code As String, ByVal Printer As Integer, ByVal ParamArray Lines() As String) As String
        Dim FileName As String = Path.Combine(PrintDir(Folder), "C1_" & Code & "_" & Printer & "_1.REQ")
        File.WriteAllText(FileName, "[Request]" & vbLf & "Code=" & Code & vbLf & "CashDeskCode=C1" & vbLf & "LocalPrinterCode=" & Printer & vbLf & "DistantPrinterCode=1" & vbLf & "Type=1" & vbLf & "Quantity=1" & vbLf & String.Join(vbLf, Lines) & vbLf)
        Return FileName
    End Function

    Friend Function ReadRequest(ByVal FileName As String) As GRequest
        Dim Request As GRequest = Nothing
        Assert.True((New GDevGlobal).GDev.FindRequest(FileName, Request))
        Return Request
    End Function

    Friend Function FirstPrinter() As GPrinter
        Assert.NotNull(Root)
        For Each p As GPrinter In GPrinter.GetAllPrinters()
            Return p
        Next
        Return Nothing
    End Function

End Module

''' <summary>
''' A driver that records what the print task asks of it; its prints fail.
''' </summary>
Friend Class RecordingDriver
    Inherits GPrinterDriver

    Public Edits, Configured As Integer
    Public Disposed As Boolean

    Public Sub New()
        MyBase.New(FirstPrinter())
    End Sub

    Public Overrides Function Init(ByVal bBatch As Boolean, ByRef ErrorMessage As String) As Boolean
        Return True
    End Function

    Public Overrides Function GetStatus() As GDeclaration.ERequestStatus
        Return GDeclaration.ERequestStatus.Printed
    End Function

    Public Overrides Function Edit(ByVal Request As GRequest, ByRef StringToPrint As String) As GDeclaration.ERequestStatus
        Edits += 1
        Request.Status = GDeclaration.ERequestStatus.PrintError
        Request.UpdateInProcess()
        Return Request.Status
    End Function

    Public Overrides Function Cancel(ByVal Request As GRequest) As GDeclaration.ERequestStatus
        Return GDeclaration.ERequestStatus.Printed
    End Function

    Public Overrides Function ConfigureAndTest() As Boolean
        Configured += 1
        Return True
    End Function

    Public Overrides Sub Dispose()
        Disposed = True
    End Sub

End Class
