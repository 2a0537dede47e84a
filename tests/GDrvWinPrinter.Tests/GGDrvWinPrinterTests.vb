''' <summary>
''' The system-printer driver run by the print task, on a copy of the test tree (G7ROOT) whose
''' printer 1 is the CUPS queue G7PDF of setup/printer.sh; its pages land as PDF files in Output.
''' </summary>
Public Class GGDrvWinPrinterTests

    ''' <summary>
    ''' The cups-pdf spool directory where the G7PDF queue writes one PDF per job.
    ''' </summary>
    Private Const Output As String = "/var/spool/cups-pdf/G7PDF"
    ''' <summary>
    ''' As a shared field, the tree is copied once, before the first test; MakeTree also points
    ''' G7ROOT at the copy for this process and the tasks it starts.
    ''' </summary>
    Private Shared ReadOnly Root As String = MakeTree()

    Private Shared Function MakeTree() As String
        Dim Source As String = Environment.GetEnvironmentVariable("G7ROOT")
        Dim Target As String = Path.Combine(Path.GetTempPath(), "GDrvWinPrinter.Tests." & Process.GetCurrentProcess().Id)
        ' Each target path swaps the Source prefix for Target; the process id in the folder name
        ' keeps separate runs from copying over one another.
        For Each f As String In Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(Path.GetDirectoryName(f.Replace(Source, Target)))
            File.Copy(f, f.Replace(Source, Target))
        Next
        ' Child processes inherit the environment, so GTSKPrinting reads the copied tree.
        Environment.SetEnvironmentVariable("G7ROOT", Target)
        Return Target
    End Function

    ''' <summary>
    ''' Configures printer 1 of this workstation on the system printer Param.
    ''' </summary>
    Private Shared Function SetPrinter(ByVal Param As String) As GPrinter
        ' One printer on workstation WS1, local code 1, of type 1, whose driver is
        ' GGDrvWinPrinter; Param is the name of the system printer.
        File.WriteAllText(Path.Combine(Root, "Shared", "Printers.INI"), "[Printers]" & vbLf & "Count=1" & vbLf & "[Printer1]" & vbLf & "Workstation=WS1" & vbLf & "LocalPrinterCode=1" & vbLf & "Name=System printer" & vbLf & "Param=" & Param & vbLf & "Type=1" & vbLf & "[PrinterType1]" & vbLf & "Assembly=GDrvWinPrinter" & vbLf & "Class=GDrvWinPrinter.GGDrvWinPrinter" & vbLf)
        ' Init runs again so that the rewritten INI is read.
        Call (New GBasic.GBGlobal).GB.Init(True)
        ' Returns the first printer configured, or Nothing when none is.
        For Each p As GPrinter In GPrinter.GetAllPrinters()
            Return p
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the print task with -autorun until it ends or Done holds (20 s at most).
    ''' </summary>
    Private Shared Sub RunTask(ByVal Done As Func(Of Boolean))
        Dim Task As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(Path.GetDirectoryName(GetType(GGDrvWinPrinterTests).Assembly.Location), "GTSKPrinting.exe") & " -autorun") With {.UseShellExecute = False})
        Dim Limit As Date = Now.AddSeconds(20)
        ' Polling ends when the task exits, when Done holds or after 20 s; Done is evaluated only
        ' while the task still runs.
        While Not Task.HasExited AndAlso Not Done() AndAlso Now < Limit
            Threading.Thread.Sleep(200)
        End While
        ' A task still running is killed, so no test leaves one behind.
        If Not Task.HasExited Then Task.Kill()
        Task.WaitForExit()
    End Sub

    ''' <summary>
    ''' The texts of the PDF files that appear in Output after Before, once Count are there.
    ''' </summary>
    Private Shared Function NewPages(ByVal Before As String(), ByVal Count As Integer) As List(Of String)
        Dim Pages As New List(Of String)
        Dim Limit As Date = Now.AddSeconds(20)
        Dim Files As String() = {}
        ' Before excludes the PDFs of earlier jobs; the loop waits until Count new files appear or
        ' 20 s pass.
        While Files.Length < Count AndAlso Now < Limit
            Threading.Thread.Sleep(500)
            Files = Directory.GetFiles(Output, "*.pdf").Except(Before).ToArray()
        End While
        ' The extra half second lets the last file finish writing before it is read.
        Threading.Thread.Sleep(500)
        For Each f As String In Files
            ' With "-" as the output file, pdftotext writes the text to standard output, and
            ' -layout keeps its layout.
            Dim Text As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout " & f & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Pages.Add(Text.StandardOutput.ReadToEnd())
            Text.WaitForExit()
        Next
        Return Pages
    End Function

    <Fact>
    Public Sub WaitingRequestIsPrintedOnePagePerTicket()
        SetPrinter("G7PDF")
        Dim Before As String() = Directory.GetFiles(Output, "*.pdf")
        Dim Waiting As String = Path.Combine(Root, "Local", "PRINT", "WAIT", "C1_P1_1_1.REQ")
        Directory.CreateDirectory(Path.GetDirectoryName(Waiting))
        ' Quantity=2 asks for two tickets, one page each.
        File.WriteAllText(Waiting, "[Request]" & vbLf & "Code=P1" & vbLf & "CashDeskCode=C1" & vbLf & "LocalPrinterCode=1" & vbLf & "DistantPrinterCode=1" & vbLf & "Type=1" & vbLf & "Quantity=2" & vbLf & "FieldCount=1" & vbLf & "[Field1]" & vbLf & "FieldType=1" & vbLf & "Info=Ticket P1 of C1" & vbLf & "XPos=10" & vbLf & "YPos=10" & vbLf & "XDim=2" & vbLf & "YDim=4" & vbLf)
        Dim Request As GRequest = Nothing
        Dim InProcess As String = Waiting.Replace("WAIT", "INPROCESS")
        ' Done holds once the request has moved to INPROCESS and reads back as Printed;
        ' FindRequest fills Request, which the asserts then check.
        RunTask(Function() File.Exists(InProcess) AndAlso (New GDevGlobal).GDev.FindRequest(InProcess, Request) AndAlso Request.Status = GDeclaration.ERequestStatus.Printed)
        Assert.Equal(GDeclaration.ERequestStatus.Printed, Request.Status)
        Assert.Equal(2, Request.NumberOfPrinted)
        Dim Pages As List(Of String) = NewPages(Before, 2)
        Assert.Equal(2, Pages.Count)
        Assert.All(Pages, Sub(p) Assert.Contains("Ticket P1 of C1", p))
        ' The processed request is removed so that a later run does not find it.
        File.Delete(InProcess)
    End Sub

    <Fact>
    Public Sub UnknownPrinterStopsTheStartWithItsError()
        Dim Driver As New GGDrvWinPrinter(SetPrinter("NOSUCH"))
        Assert.Equal(GDeclaration.ERequestStatus.PrinterUnavailable, Driver.GetStatus())
        Dim StatusFile As String = Path.Combine(Root, "Local", "PRINT", "GTSKPrinting.STATUS")
        ' With Done always False, RunTask waits until the task stops on its error or 20 s pass;
        ' the status file then holds ERROR, a tab and the message.
        RunTask(Function() False)
        Assert.Equal("ERROR" & vbTab & "System printer: Printer not found: NOSUCH", File.ReadAllText(StatusFile).Trim())
    End Sub

    <Fact>
    Public Sub TestPrintPrintsTheLabelledSamplesOnOnePage()
        Dim Driver As New GGDrvWinPrinter(SetPrinter("G7PDF"))
        Dim Message As String = Nothing
        Assert.True(Driver.Init(True, Message))
        Dim Before As String() = Directory.GetFiles(Output, "*.pdf")
        ' Testprint then Close on the dialog, as the user does
        Dim Click As New Windows.Forms.Timer With {.Interval = 500}
        AddHandler Click.Tick, Sub()
                                   Click.Stop()
                                   Dim Dialog As Windows.Forms.Form = Windows.Forms.Application.OpenForms(0)
                                   CType(Dialog.Controls("cmdTestPrint"), Windows.Forms.Button).PerformClick()
                                   CType(Dialog.Controls("cmdClose"), Windows.Forms.Button).PerformClick()
                               End Sub
        Click.Start()
        Driver.ConfigureAndTest()
        Dim Labels As New Dictionary(Of String, String)
        For Each f As GRField In Driver.Fields
            ' Samples at YPos 30 or more are the labelled ones, keyed as "style/direction".
            If f.YPos >= 30 Then Labels(f.Style & "/" & f.WritingDirection) = f.Info.Trim()
        Next
        Assert.Equal("Bold", Labels(GDeclaration.EFieldStyle.EBold & "/0"))
        Assert.Equal("Underline", Labels(GDeclaration.EFieldStyle.EUnderline & "/0"))
        Assert.Equal("Reverse", Labels(GDeclaration.EFieldStyle.EReverse & "/0"))
        Assert.Equal("Right to left", Labels("0/" & GDeclaration.EFieldWritingDirection.ERightLeft))
        Assert.Equal("Bottom to top", Labels("0/" & GDeclaration.EFieldWritingDirection.EBottomTop))
        Dim Page As String = Assert.Single(NewPages(Before, 1))
        For Each Text As String In {"--> X", "--> Y", "Bold", "Underline", "Reverse", "Left to right", "Top to bottom", "Right to left", "Bottom to top", "1-1", "1-2", "2-3", "3-4", "3-5", "4-6"}
            Assert.Contains(Text, Page)
        Next
        ' The Reverse box is black along the whole word as drawn (its top row, above the glyphs)
        Dim Pdf As String = Directory.GetFiles(Output, "*.pdf").Except(Before).Single()
        Dim Tool As Process = Process.Start(New ProcessStartInfo("pdftotext", "-bbox " & Pdf & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' In pdftotext -bbox output, splitting a word line on quotes puts xMin, yMin and xMax at
        ' indices 1, 3 and 5.
        Dim Word As String() = Tool.StandardOutput.ReadToEnd().Split(CChar(vbLf)).Single(Function(l) l.EndsWith(">Reverse</word>")).Split(""""c)
        Tool.WaitForExit()
        ' At 72 dpi one pixel is one PDF point, so the word box maps straight to pixel positions
        ' in the gray PGM.
        Process.Start("pdftoppm", "-r 72 -gray -singlefile " & Pdf & " " & Path.Combine(Root, "page")).WaitForExit()
        Dim Pixels As Byte() = File.ReadAllBytes(Path.Combine(Root, "page.pgm"))
        ' The PGM header reads "P5 width height 255", so Size(1) is the width and Size(2) the
        ' height.
        Dim Size As String() = Text.Encoding.ASCII.GetString(Pixels, 0, 20).Split({" "c, CChar(vbLf)})
        ' The pixel data is the last width×height bytes; skipping (yMin+1) rows of it gives the
        ' row just below the box top, e.g. width 600 and yMin 100 give an offset of 101×600 into
        ' that data.
        Dim Row As Integer = Pixels.Length - CInt(Size(1)) * CInt(Size(2)) + (CInt(Val(Word(3))) + 1) * CInt(Size(1))
        For x As Integer = CInt(Val(Word(1))) + 1 To CInt(Val(Word(5))) - 1
            ' Every pixel strictly between xMin and xMax on that row must be darker than 128.
            Assert.True(Pixels(Row + x) < 128, "Reverse box ends before " & x & " pt, the word at " & Word(1) & "-" & Word(5))
        Next
    End Sub

End Class
