Partial Public Class GGBasic

    ' Splits a full path into its folder (without the last separator) and its file name.
    Public Sub AnalyzePath(ByVal Path As String, ByRef Directory As String, ByRef FileName As String)
        Dim Pos As Integer = Path.LastIndexOfAny(New Char() {"\"c, "/"c})
        Directory = Path.Substring(0, Math.Max(Pos, 0))
        FileName = Path.Substring(Pos + 1)
    End Sub

    ' Database user of the access-control SQL databases ([SDControl] User of Workstation.INI).
    Public ReadOnly Property SDControlUserName() As String
        Get
            Dim s As String = ""
            Settings.ReadString("SDControl", "User", "", s, False)
            Return s
        End Get
    End Property

End Class
