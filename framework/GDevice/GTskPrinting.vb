''' <summary>
''' The print task's side of its launcher. The task is started by hand (Manual) unless its
''' command line holds the word -autorun (AutoRun: no message boxes). It reports to the launcher
''' in GLocalPath\PRINT\GTSKPrinting.STATUS: START while it starts, then OK, or ERROR and the reason.
''' </summary>
Public Class GTskPrinting

    Public Enum StartModeEnum
        Manual
        AutoRun
    End Enum

    Private Shared m_StartMode As StartModeEnum = StartModeEnum.Manual

    Public Shared Sub SetStartMode(ByVal CommandLine As String)
        m_StartMode = StartModeEnum.Manual
        For Each Word As String In CommandLine.Split(" "c)
            If String.Equals(Word, "-autorun", StringComparison.OrdinalIgnoreCase) Then m_StartMode = StartModeEnum.AutoRun
        Next
    End Sub

    Public Shared Function GetStartMode() As StartModeEnum
        Return m_StartMode
    End Function

    Public Shared Sub SignalStart()
        WriteStatus("START")
    End Sub

    Public Shared Sub SignalStatus(ByVal bOk As Boolean, ByVal Message As String)
        WriteStatus(If(bOk, "OK", "ERROR" & vbTab & Message))
    End Sub

    Private Shared Sub WriteStatus(ByVal Text As String)
        File.WriteAllText(GGDevice.PrintPath("GTSKPrinting.STATUS"), Text & Environment.NewLine)
    End Sub

End Class
