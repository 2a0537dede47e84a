''' <summary>
''' One folder of the installation, by path (Root).
''' </summary>
Public Class GDirectory

    Public Root As String = ""

    Public ReadOnly Property IsAccessible() As Boolean
        Get
            Return Directory.Exists(Root)
        End Get
    End Property

    ''' <summary>
    ''' Creates the folder and the folders above it that are missing.
    ''' </summary>
    Public Sub Create()
        Directory.CreateDirectory(Root)
    End Sub

End Class
