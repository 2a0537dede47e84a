''' <summary>
''' The CO370 driver as the print task creates it (GPrinterFactory, Init, GetStatus), on a copy of
''' the test tree whose printer 2 is the coder stand-in at the far end of a socat pseudo-terminal,
''' named by COM1; the printer type names the driver's assembly by its path, the test runner being
''' the program. The stand-in writes its printed cards and its log into Output.
''' </summary>
Public Class Coder
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "GSD360.Tests." & Process.GetCurrentProcess().Id)
    Public ReadOnly Output As String = Path.Combine(Root, "coder")
    Public ReadOnly Port As String = Path.Combine(Root, "COM1")
    Public ReadOnly Driver As GPrinterDriver
    Private ReadOnly Socat As Process

    Public Sub New()
        Dim Source As String = Environment.GetEnvironmentVariable("G7ROOT")
        For Each f As String In Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(Path.GetDirectoryName(f.Replace(Source, Root)))
            File.Copy(f, f.Replace(Source, Root))
        Next
        Dim Bin As String = Path.GetDirectoryName(GetType(Coder).Assembly.Location)
        File.AppendAllText(Path.Combine(Root, "Shared", "Printers.INI"), "[PrinterType10]" & vbLf & "Assembly=" & Path.Combine(Bin, "GSD360") & vbLf & "[Printers]" & vbLf & "Count=1" & vbLf & "[Printer1]" & vbLf & "Workstation=WS1" & vbLf & "LocalPrinterCode=2" & vbLf & "Name=Coder" & vbLf & "Param=COM1,TX" & vbLf & "Type=10" & vbLf & "CardSupports=59/KC1" & vbLf)
        Directory.CreateDirectory(Path.Combine(Root, "Shared", "Firmware", "CO370"))
        Environment.SetEnvironmentVariable("G7ROOT", Root)
        Environment.SetEnvironmentVariable("COM1", Port)
        Dim Stub As String = Path.Combine(Bin, "..", "CO370", "CO370.exe")
        Socat = Process.Start(New ProcessStartInfo("socat", "pty,rawer,link=" & Port & " EXEC:""mono " & Stub & " " & Output & """") With {.UseShellExecute = False})
        Dim Limit As Date = Now.AddSeconds(10)
        While Not File.Exists(Port) AndAlso Now < Limit
            Threading.Thread.Sleep(100)
        End While
        Try
            Call (New GBasic.GBGlobal).GB.Init(True)
            For Each p As GPrinter In GPrinter.GetAllPrinters()
                Driver = GPrinterFactory.GGPrinterFactory.CreatePrinterDriver(p)
            Next
            Dim Message As String = ""
            Assert.True(Driver.Init(True, Message), Message)
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A request of cash desk C1 for printer 2 from its ini text (Lines, see the README), as the
    ''' print task reads it from PRINT\WAIT.
    ''' </summary>
    Public Function Request(ByVal Code As String, ByVal ParamArray Lines() As String) As GRequest
        Dim FileName As String = Path.Combine(Root, "Local", "PRINT", "WAIT", "C1_" & Code & "_2_1.REQ")
        File.WriteAllText(FileName, "[Request]" & vbLf & "Code=" & Code & vbLf & "CashDeskCode=C1" & vbLf & "CompanyCode=59" & vbLf & "LocalPrinterCode=2" & vbLf & "DistantPrinterCode=1" & vbLf & "Type=1" & vbLf & "Quantity=1" & vbLf & String.Join(vbLf, Lines) & vbLf)
        Dim Result As GRequest = Nothing
        Assert.True((New GDevGlobal).GDev.FindRequest(FileName, Result))
        File.Delete(FileName)
        Return Result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Driver IsNot Nothing Then Driver.Dispose()
        If Not Socat.HasExited Then Socat.Kill()
        Socat.WaitForExit()
    End Sub

End Class
