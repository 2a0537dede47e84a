''' <summary>
''' Creates printer drivers. A printer's type names its driver: the assembly file
''' (&lt;Assembly&gt;.dll) and the class, which takes the printer in its constructor. The assembly is
''' looked for beside the program, then in the folder &lt;Assembly&gt; beside the program's own
''' folder (the build output layout bin\&lt;project&gt;\).
''' </summary>
Public Class GGPrinterFactory

    ''' <summary>
    ''' The printer's driver, or Nothing (traced) when its assembly or class cannot be found.
    ''' </summary>
    Public Shared Function CreatePrinterDriver(ByVal Printer As GPrinter) As GPrinterDriver
        Dim AssemblyName As String = Printer.PrinterType.AssemblyName
        Dim Folder As String = AppDomain.CurrentDomain.BaseDirectory
        For Each FileName As String In New String() {Path.Combine(Folder, AssemblyName & ".dll"), Path.Combine(Folder, "..", AssemblyName, AssemblyName & ".dll")}
            If AssemblyName = "" OrElse Not File.Exists(FileName) Then Continue For
            Dim DriverType As Type = Reflection.Assembly.LoadFrom(FileName).GetType(Printer.PrinterType.ClassName)
            If DriverType Is Nothing Then Exit For
            Return CType(Activator.CreateInstance(DriverType, Printer), GPrinterDriver)
        Next
        GGDevice.TracePrintEngine.Print(GBasicCS.TraceLevel.Error, "No driver {0} in {1}.dll for printer {2}", Printer.PrinterType.ClassName, AssemblyName, Printer.PrinterName)
        Return Nothing
    End Function

End Class
