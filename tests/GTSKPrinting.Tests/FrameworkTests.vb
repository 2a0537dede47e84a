''' <summary>
''' The framework rules the print task rests on.
''' </summary>
Public Class FrameworkTests

    ''' <summary>
    ''' Section and key names match without regard to case, spaces around keys and values are
    ''' trimmed, and "Yes" reads as True.
    ''' </summary>
    <Fact>
    Public Sub IniReadsAnswerFalseAndTheDefaultForWhatIsMissingOrUnreadable()
        Dim FileName As String = Path.Combine(Tree.Root, "Local", "LocalIni", "Read.INI")
        File.WriteAllText(FileName, "; comment" & vbLf & "[Config]" & vbLf & " Timer = 250 " & vbLf & "Name=abc" & vbLf & "Flag=Yes" & vbLf & "Bad=x1" & vbLf)
        Dim Config As New GConfig
        Dim s As String = "", n As Integer, b As Boolean
        Assert.True(Config.Init(FileName))
        Assert.True(Config.ReadLong("config", "timer", 100, n) AndAlso n = 250)
        Assert.True(Config.ReadString("Config", "Name", "", s) AndAlso s = "abc")
        Assert.True(Config.ReadBoolean("Config", "Flag", False, b) AndAlso b)
        ' An unparsable value makes ReadLong return False and sets the output to the default, 100.
        Assert.False(Config.ReadLong("Config", "Bad", 100, n))
        Assert.Equal(100, n)
        ' A missing section makes ReadString return False and gives back the default.
        Assert.False(Config.ReadString("Database", "Message", "dflt", s, False))
        Assert.Equal("dflt", s)
    End Sub

    <Fact>
    Public Sub RequestFileRoundTripsThroughSaveAndFindRequest()
        ' The request is read from WAIT, its WAIT file deleted, and then UpdateInProcess writes it
        ' to INPROCESS; FindRequestInProcess finds it again by cash desk, code and the two printer
        ' codes.
        Dim Original As GRequest = ReadRequest(WriteRequest("WAIT", "R1-D", 3, "Type=4", "Status=10", "MainTicketCode=AB0042", "Specimen=True", "FieldCount=1", "TicketCount=1", "[Field1]", "FieldType=1", "Info=Hello", "XPos=12", "[Ticket1]", "PermissionSerialNumber=S9"))
        File.Delete(Original.GetFileName("PRINT\WAIT"))
        Original.NumberOfPrinted = 1
        Assert.True(Original.UpdateInProcess())
        Dim Copy As GRequest = Nothing
        Assert.True((New GDevGlobal).GDev.FindRequestInProcess(Original.CashDeskCode, Original.Code, Original.LocalPrinterCode, Original.DistantPrinterCode, Copy))
        Dim Field As GRField = Nothing
        Assert.True(Copy.FindFirstField(Field))
        Assert.Equal("Hello|12", Field.Info & "|" & Field.XPos)
        Assert.False(Copy.FindNextField(Field))
        ' Type 4 reads back as GetSerialNumber and Status 10 as ReadingUPID.
        Assert.Equal(GDeclaration.ERequestType.GetSerialNumber, Copy.RequestType)
        Assert.Equal(GDeclaration.ERequestStatus.ReadingUPID, Copy.Status)
        Assert.Equal("S9", Copy.RTicketsCodes(1).PermissionSerialNumber)
        ' The test expects the "-D" code to mark a duplicate and the control number 42 to come
        ' from AB0042.
        Assert.True(Copy.IsSpecimen AndAlso Copy.IsDuplicate() AndAlso Copy.NumberOfPrinted = 1 AndAlso Copy.GetControlNumber() = 42)
    End Sub

    <Fact>
    Public Sub MovingOntoAnExistingFileRaisesError58()
        Dim Source As New GBasicFile
        Source.Path = WriteRequest("WAIT", "M1", 3)
        Dim Target As String = WriteRequest("INPROCESS", "M1", 3)
        Dim Number As Integer
        Try
            Source.Move(Target)
        Catch ex As Exception
            ' In Visual Basic, Err.Number holds 58, the runtime's "File already exists", while a
            ' Catch is running.
            Number = Err.Number
        End Try
        Assert.Equal(58, Number)
        Source.Delete()
        File.Delete(Target)
    End Sub

    <Fact>
    Public Sub StartModeFollowsTheCommandLineAndSignalsReachTheStatusFile()
        ' "-AUTORUN" is matched without regard to case, but "-autorun2" is not taken as autorun,
        ' so the whole switch must match.
        GDevice.GTskPrinting.SetStartMode("g7 -AUTORUN")
        Assert.Equal(GDevice.GTskPrinting.StartModeEnum.AutoRun, GDevice.GTskPrinting.GetStartMode())
        GDevice.GTskPrinting.SetStartMode("g7 -autorun2")
        Assert.Equal(GDevice.GTskPrinting.StartModeEnum.Manual, GDevice.GTskPrinting.GetStartMode())
        Dim Status As String = PrintDir("GTSKPrinting.STATUS")
        GDevice.GTskPrinting.SignalStart()
        Assert.Equal("START", File.ReadAllText(Status).Trim())
        GDevice.GTskPrinting.SignalStatus(False, "Test: not ready")
        ' A failed status is written as ERROR, a tab, then the message.
        Assert.Equal("ERROR" & vbTab & "Test: not ready", File.ReadAllText(Status).Trim())
    End Sub

End Class
