''' <summary>
''' The print task's jobs: its start, its queue and its tray menu.
''' </summary>
Public Class PrintTaskTests

    ''' <summary>
    ''' Runs the print task with -autorun until Done holds (True) or 20 s pass, then ends it.
    ''' </summary>
    Private Shared Function RunTask(ByVal Done As Func(Of Boolean)) As Boolean
        ' The task runs under mono from the test's own bin folder; Done is polled every 200 ms
        ' until it holds, 20 s pass, or the task exits, and it is checked once more after the
        ' loop.
        Dim Task As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(Path.GetDirectoryName(GetType(PrintTaskTests).Assembly.Location), "GTSKPrinting.exe") & " -autorun") With {.UseShellExecute = False})
        Try
            Dim Limit As Date = Now.AddSeconds(20)
            While Not Done() AndAlso Now < Limit AndAlso Not Task.HasExited
                Threading.Thread.Sleep(200)
            End While
            Return Done()
        Finally
            ' The task is killed if still running, so no task outlives the test.
            If Not Task.HasExited Then Task.Kill()
            Task.WaitForExit()
        End Try
    End Function

    <Fact>
    Public Sub StartClosesStaleRequestsAndTheQueueEndsUnknownPrinterRequestsAsUnavailable()
        ' The task has to recreate the deleted ini at start.
        File.Delete(Path.Combine(Root, "Local", "LocalIni", "GTSKPrinting.INI"))
        Dim Stale As String = WriteRequest("INPROCESS", "S1", 5, "Status=1", "Quantity=2")
        Dim Done As String = WriteRequest("INPROCESS", "S2", 5, "Status=7")
        Dim Waiting As String = WriteRequest("WAIT", "Q1", 8)
        Dim Moved As String = Waiting.Replace("WAIT", "INPROCESS")
        ' The request for printer 8 is moved from WAIT to INPROCESS and ended with
        ' PrinterUnavailable.
        Assert.True(RunTask(Function() File.Exists(Moved) AndAlso ReadRequest(Moved).Status = GDeclaration.ERequestStatus.PrinterUnavailable))
        Assert.False(File.Exists(Waiting))
        Assert.True(File.Exists(Path.Combine(Root, "Local", "LocalIni", "GTSKPrinting.INI")))
        Assert.Equal("OK", File.ReadAllText(PrintDir("GTSKPrinting.STATUS")).Trim())
        ' The stale request with Status 1 is closed as Printed with both of its 2 copies counted,
        ' while the one with Status 7 ends as PrintError.
        Assert.Equal(GDeclaration.ERequestStatus.Printed, ReadRequest(Stale).Status)
        Assert.Equal(2, ReadRequest(Stale).NumberOfPrinted)
        Assert.Equal(GDeclaration.ERequestStatus.PrintError, ReadRequest(Done).Status)
        For Each f As String In New String() {Stale, Done, Moved}
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub StartWithoutMessageFileEntryStopsAndTracesInAutoRun()
        Dim Ini As String = Path.Combine(Root, "Local", "LocalIni", "GTSKPrinting.INI")
        Dim TraceFile As String = Path.Combine(Root, "Local", "Trace", "GTSKPrinting.log")
        ' This ini holds only Timer, so the message file entry is missing; the old status file is
        ' deleted so that its absence afterwards shows the task stopped before signalling.
        File.WriteAllText(Ini, "[Config]" & vbLf & "Timer=100" & vbLf)
        Try
            File.Delete(PrintDir("GTSKPrinting.STATUS"))
            Assert.True(RunTask(Function() File.Exists(TraceFile) AndAlso File.ReadAllText(TraceFile).Contains("Entry missing in GTSKPrinting.ini")))
            Assert.False(File.Exists(PrintDir("GTSKPrinting.STATUS")))
        Finally
            File.Delete(Ini)
        End Try
    End Sub

    <Fact>
    Public Sub DuplicateOfAFailedPrintInTheBatchIsClosedWithoutThePrinter()
        Dim Driver As New RecordingDriver
        ' The recording driver replaces the real printers, so edits are counted without any
        ' hardware.
        DMain._printers.Clear()
        DMain._printers.Add(Driver)
        Dim Request As GRequest = Nothing
        WriteRequest("WAIT", "D1", 5, "Specimen=True", "BatchNumOrder=1")
        Assert.True((New GDevGlobal).GDev.FindRequestWait(Request))
        DMain.TreatRequest(Request)
        WriteRequest("WAIT", "D1-D", 5, "BatchNumOrder=2")
        Assert.True((New GDevGlobal).GDev.FindRequestWait(Request))
        DMain.TreatRequest(Request)
        ' The driver is called for the first request only; the duplicate in batch position 2 is
        ' closed as Printed with one copy, without calling the driver.
        Assert.Equal(1, Driver.Edits)
        Dim Duplicate As GRequest = ReadRequest(Request.GetFileName("PRINT\INPROCESS"))
        Assert.Equal(GDeclaration.ERequestStatus.Printed, Duplicate.Status)
        Assert.Equal(1, Duplicate.NumberOfPrinted)
        Assert.Empty(Directory.GetFiles(PrintDir("WAIT")))
        DMain._printers.Clear()
    End Sub

    <Fact>
    Public Sub TrayMenuPausesResumesSavesConfiguresAndQuits()
        Dim Driver As New RecordingDriver
        DMain._printers.Clear()
        DMain._printers.Add(Driver)
        Assert.True(DMain.MMessage.Init(Path.Combine(Root, "G7", "Message", "GTSKPrinting.mdb")))
        DMain.bShowMenuAdmin = True
        DMain.frmPrinting = New frmGTSKPrinting()
        DMain.frmPrinting.Show()
        Try
            Dim Items As Windows.Forms.Menu.MenuItemCollection = DMain.MyNotifyIcon.ContextMenu.MenuItems
            ' Item 0 is the printer (configure), item 2 is Save requests, item 3 is Pause and item
            ' 5 is Quit; the "-" entries are separators.
            Assert.Equal("5 - Test|-|Save requests|Pause|-|Quit", String.Join("|", Array.ConvertAll(Items.Cast(Of Windows.Forms.MenuItem).ToArray(), Function(m) m.Text)))
            WriteRequest("WAIT", "P1", 5)
            ' While paused from the menu, FindRequest returns Nothing even though a request is
            ' waiting.
            Items(3).PerformClick()
            Assert.Null(DMain.FindRequest())
            Items(3).PerformClick()
            ' A PAUSE file in the print folder also pauses the task and sets bPausedByFile;
            ' deleting the file resumes it.
            File.WriteAllText(PrintDir("PAUSE"), "")
            Assert.Null(DMain.FindRequest())
            Assert.True(DMain.bPausedByFile)
            File.Delete(PrintDir("PAUSE"))
            Assert.NotNull(DMain.FindRequest())
            ' The waiting request is removed so that it does not outlast the test.
            File.Delete(PrintDir("WAIT") & "/C1_P1_5_1.REQ")
            Items(2).PerformClick()
            Assert.True(DMain.bSaveRequest)
            Items(0).PerformClick()
            Assert.Equal(1, Driver.Configured)
            ' Quit disposes the driver and the form.
            Items(5).PerformClick()
            Assert.True(Driver.Disposed AndAlso DMain.frmPrinting.IsDisposed)
        Finally
            File.Delete(PrintDir("PAUSE"))
            DMain._printers.Clear()
        End Try
    End Sub

End Class
