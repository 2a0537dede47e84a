''' <summary>
''' A message catalogue: one SQLite file (table Message: Domain, Number, Text) read through the
''' ODBC driver SQLite3 without a DSN. Init loads every text; FindMessage answers "" for a
''' domain and number the file lacks.
''' </summary>
Public Class GMMessage

    Private ReadOnly m_Messages As New Dictionary(Of String, String)

    Public Function Init(ByVal FileName As String) As Boolean
        m_Messages.Clear()
        FileName = FileName.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        If Not File.Exists(FileName) Then Return False
        Try
            Using Connection As New OdbcConnection("Driver=SQLite3;Database=" & FileName)
                Connection.Open()
                Using Command As New OdbcCommand("SELECT Domain, Number, Text FROM Message", Connection)
                    Using Reader As OdbcDataReader = Command.ExecuteReader()
                        While Reader.Read()
                            m_Messages(Convert.ToInt32(Reader(0)) & "," & Convert.ToInt32(Reader(1))) = Convert.ToString(Reader(2))
                        End While
                    End Using
                End Using
            End Using
            Return True
        Catch ex As Exception
            Call (New GBGlobal).GB.Error.InitWithString("Message file not readable", GDeclaration.EErrorLevel.Error, "GMMessage", "Init", FileName, ex.Message, 0)
            Return False
        End Try
    End Function

    Public Function FindMessage(ByVal Domain As Integer, ByVal Number As Integer) As String
        Dim Text As String = ""
        m_Messages.TryGetValue(Domain & "," & Number, Text)
        Return Text
    End Function

End Class
