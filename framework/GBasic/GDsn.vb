'----------------------------------------------------------------------------------------------
' GDsn : ODBC data source entry, registered in unixODBC's odbc.ini (the file named by ODBCINI).
' Access files and SQL Server databases are both SQLite files here (driver SQLite3); a SQL Server
' database is the file <GPath>\DB\<database>.db.
'----------------------------------------------------------------------------------------------
Public Class GDsn

    Private Const DRIVER As String = "SQLite3"

    Private mName As String
    Private mDatabase As String
    Private mDescription As String
    Private mNoCreate As Boolean

    Public Sub InitAccess(ByVal DSN As String, ByVal MdbPath As String)
        mName = DSN
        mDatabase = MdbPath
        mDescription = "Access " & MdbPath
        mNoCreate = False
    End Sub

    Public Sub InitSQLServer(ByVal DSN As String, ByVal Server As String, ByVal Database As String)
        mName = DSN
        mDatabase = (New GBGlobal).GB.GPath & "\DB\" & Database & ".db"
        mDescription = "SQL Server " & Server & " " & Database
        mNoCreate = True
    End Sub

    ' True when the DSN is registered
    Public Function Find(ByVal DSN As String, Optional ByVal Flag As Integer = 0) As Boolean
        Return ReadLines().Exists(Function(l) l.Trim().Equals("[" & DSN & "]", StringComparison.OrdinalIgnoreCase))
    End Function

    ' Registers the DSN, replacing an entry of the same name
    Public Function Save(Optional ByVal Flag As Boolean = False) As Boolean
        Try
            Dim Lines As List(Of String) = ReadLines()
            Dim Start As Integer = Lines.FindIndex(Function(l) l.Trim().Equals("[" & mName & "]", StringComparison.OrdinalIgnoreCase))
            If Start >= 0 Then
                Dim Last As Integer = Start + 1
                Do While Last < Lines.Count AndAlso Not Lines(Last).TrimStart().StartsWith("[")
                    Last += 1
                Loop
                Lines.RemoveRange(Start, Last - Start)
            End If
            Lines.Add("[" & mName & "]")
            Lines.Add("Description=" & mDescription)
            Lines.Add("Driver=" & DRIVER)
            Lines.Add("Database=" & mDatabase.Replace("\", "/"))
            If mNoCreate Then Lines.Add("NoCreat=1")
            File.WriteAllLines(IniPath(), Lines.ToArray())
            Return True
        Catch ex As Exception
            Call (New GBGlobal).GB.Error.InitWithString("DSN not saved", EErrorLevel.Error, "GDsn", "Save", mName, ex.Message, 0)
            Return False
        End Try
    End Function

    ' Registers a new DSN (an entry of the same name is replaced, as Save does)
    Public Function AddNew(Optional ByVal Flag As Boolean = False) As Boolean
        Return Save(Flag)
    End Function

    Private Shared Function IniPath() As String
        Dim Path As String = Environment.GetEnvironmentVariable("ODBCINI")
        If String.IsNullOrEmpty(Path) Then Path = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".odbc.ini")
        Return Path
    End Function

    Private Shared Function ReadLines() As List(Of String)
        If Not File.Exists(IniPath()) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(IniPath()))
    End Function
End Class
