''' <summary>
''' The pole display driver on the display stand-in (stubs/PoleDisplay) at the far end of a socat
''' pseudo-terminal that COM7 names, in the test tree of G7ROOT.
''' </summary>
Public Class GGDCitizenTests

    Private Shared ReadOnly Work As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "GDCitizen.Tests." & Process.GetCurrentProcess().Id)).FullName

    ''' <summary>
    ''' Waits until the display shows Line1 and Line2 (5 s at most), then compares.
    ''' </summary>
    Private Shared Sub AssertShown(ByVal Screen As String, ByVal Line1 As String, ByVal Line2 As String)
        Dim Text As String = ""
        Dim Limit As Date = Now.AddSeconds(5)
        Do
            Threading.Thread.Sleep(200)
            If File.Exists(Screen) Then Text = File.ReadAllText(Screen)
        Loop Until Text = Line1 & vbLf & Line2 & vbLf OrElse Now > Limit
        Assert.Equal(Line1 & vbLf & Line2 & vbLf, Text)
    End Sub

    ''' <summary>
    ''' Starts the display stand-in behind a pseudo-terminal linked at Port; it shows its lines in Screen.
    ''' </summary>
    Private Shared Function StartDisplay(ByVal Port As String, ByVal Screen As String) As Process
        Dim StandIn As String = Path.Combine(Path.GetDirectoryName(GetType(GGDCitizenTests).Assembly.Location), "PoleDisplay.exe")
        Return Process.Start(New ProcessStartInfo("socat", "pty,rawer,link=" & Port & " EXEC:""mono " & StandIn & " " & Screen & """") With {.UseShellExecute = False})
    End Function

    <Fact>
    Public Sub DisplayShowsLine1LeftAndLine2RightInTheDisplaysCharacters()
        Dim Port As String = Path.Combine(Work, "COM7"), Screen As String = Path.Combine(Work, "display.txt")
        Dim Socat As Process = StartDisplay(Port, Screen)
        Try
            AssertShown(Screen, Space(20), Space(20))
            Environment.SetEnvironmentVariable("COM7", Port)
            Dim Driver As New GGDCitizen(New GDisplay("COM7"))
            Assert.True(Driver.Init())
            Assert.True(Driver.Display("Café crème brûlée à 3 €", "Total 12,50 €"))
            ' Line 1 cut to 20, line 2 right-aligned; accents through the display's code page, € as E
            AssertShown(Screen, "Café crème brûlée à ", "       Total 12,50 E")
            Assert.True(Driver.Clear())
            AssertShown(Screen, Space(20), Space(20))
            Driver.Display("Café", "12,50")
            AssertShown(Screen, "Café" & Space(16), Space(15) & "12,50")
            ' Dispose blanks the display and closes the port: later lines go nowhere
            Driver.Dispose()
            AssertShown(Screen, Space(20), Space(20))
            Driver.Display("Café", "12,50")
            Threading.Thread.Sleep(500)
            AssertShown(Screen, Space(20), Space(20))
        Finally
            Socat.Kill()
            Socat.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub InitFailsWithItsErrorOnAParamWithoutPortOrDeviceAndStartsOnceTheDeviceIsThere()
        Environment.SetEnvironmentVariable("COM8", Path.Combine(Work, "none"))
        For Each Param As String In {"XYZ", "COM8"}
            Dim Driver As New GGDCitizen(New GDisplay(Param))
            Assert.False(Driver.Init())
            Dim Err As GBasic.GError = (New GBasic.GBGlobal).GB.Error
            Assert.Equal("Erreur lors de l'initialisation de l'afficheur Citizen", Err.Message.Message)
            Assert.Equal(Param, Err.Info)
        Next
        ' the same driver starts once its device is there
        Dim Driver8 As New GGDCitizen(New GDisplay("COM8")), Screen As String = Path.Combine(Work, "display8.txt")
        Assert.False(Driver8.Init())
        Dim Socat As Process = StartDisplay(Path.Combine(Work, "none"), Screen)
        Try
            AssertShown(Screen, Space(20), Space(20))
            Assert.True(Driver8.Init())
            Driver8.Display("Café", "12,50")
            AssertShown(Screen, "Café" & Space(16), Space(15) & "12,50")
            Driver8.Dispose()
        Finally
            Socat.Kill()
            Socat.WaitForExit()
        End Try
    End Sub

End Class
