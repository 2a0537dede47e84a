' Example host of 007_GDCitizen: GDCitizenExample.exe [param [line1 [line2]]], defaults COM3,
' "Café", "12,50". Opens the display, shows the two lines, clears it after Enter, closes it.
Module Program
    Sub Main(ByVal args As String())
        Dim Driver As New GGDCitizen(New GDisplay(If(args.Length > 0, args(0), "COM3")))
        If Not Driver.Init() Then
            Console.WriteLine("Init failed: " & (New GBasic.GBGlobal).GB.Error.ToString())
            Return
        End If
        Console.WriteLine("Init: True")
        Console.WriteLine("Display: " & Driver.Display(If(args.Length > 1, args(1), "Café"), If(args.Length > 2, args(2), "12,50")))
        Console.ReadLine()
        Console.WriteLine("Clear: " & Driver.Clear())
        Driver.Dispose()
        Console.WriteLine("Disposed")
    End Sub
End Module
