''' <summary>
''' One file of the installation, by path.
''' </summary>
Public Class GBasicFile

    Public Path As String = ""

    ''' <summary>
    ''' The file exists and can be opened for reading; with ShowError a refusal is shown.
    ''' </summary>
    Public Function IsAccessible(Optional ByVal ShowError As Boolean = False) As Boolean
        Try
            Using s As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
            End Using
            Return True
        Catch ex As Exception
            If ShowError Then MsgBox(Path & vbNewLine & ex.Message, MsgBoxStyle.Exclamation)
            Return False
        End Try
    End Function

    Public Function Copy(ByVal Destination As String, ByVal Overwrite As Boolean) As Boolean
        Try
            File.Copy(Path, Destination, Overwrite)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Delete() As Boolean
        Try
            File.Delete(Path)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves the file; an existing target raises VB error 58 (file already exists), as Name does.
    ''' </summary>
    Public Function Move(ByVal Destination As String) As Boolean
        If File.Exists(Destination) Then Err.Raise(58)
        File.Move(Path, Destination)
        Path = Destination
        Return True
    End Function

End Class
