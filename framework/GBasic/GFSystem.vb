''' <summary>
''' File system and process helpers of the framework object (GGBasic.FSystem).
''' </summary>
Public Class GFSystem

    Public Sub Sleep(ByVal Milliseconds As Integer)
        System.Threading.Thread.Sleep(Milliseconds)
    End Sub

    Public Function GetTempDir() As String
        Return System.IO.Path.GetTempPath()
    End Function

End Class
