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
        Dim Driver As Object = CreateInstance(Printer.PrinterType.AssemblyName, Printer.PrinterType.ClassName, Printer)
        If Driver Is Nothing Then GGDevice.TracePrintEngine.Print(GBasicCS.TraceLevel.Error, "No driver {0} in {1}.dll for printer {2}", Printer.PrinterType.ClassName, Printer.PrinterType.AssemblyName, Printer.PrinterName)
        Return CType(Driver, GPrinterDriver)
    End Function

    ''' <summary>
    ''' An object of the class ClassName of &lt;AssemblyName&gt;.dll made with Args, or Nothing when
    ''' the assembly or class cannot be found.
    ''' </summary>
    Public Shared Function CreateInstance(ByVal AssemblyName As String, ByVal ClassName As String, ByVal ParamArray Args() As Object) As Object
        Dim Folder As String = AppDomain.CurrentDomain.BaseDirectory
        For Each FileName As String In New String() {Path.Combine(Folder, AssemblyName & ".dll"), Path.Combine(Folder, "..", AssemblyName, AssemblyName & ".dll")}
            If AssemblyName = "" OrElse Not File.Exists(FileName) Then Continue For
            Dim ClassType As Type = Reflection.Assembly.LoadFrom(FileName).GetType(ClassName)
            If ClassType Is Nothing Then Exit For
            Return Activator.CreateInstance(ClassType, Args)
        Next
        Return Nothing
    End Function

End Class
