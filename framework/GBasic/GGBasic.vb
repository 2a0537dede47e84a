''' <summary>
''' The framework object: installation paths, workstation settings, the last error and the file
''' system helper. Everything comes from the tree named by the environment variable G7ROOT:
''' G7ROOT itself (GPath), G7ROOT\G7 (G7Path), G7ROOT\Local (GLocalPath), G7ROOT\Shared
''' (GSharedPath); the workstation key is read from GLocalPath\LocalIni\Workstation.INI.
''' </summary>
Partial Public Class GGBasic

    Public Enum EInitMessages
        EMessageNotFound
        EMessageInitFirst
        gbLoadConfig
        LanguageFileNotInstalled
        DriverMessagesAccessError
        EIMErrorIniFile = EMessageNotFound
        EIMErrorMessageClass = EMessageInitFirst
    End Enum

    Private m_Init As Boolean
    Private m_Batch As Boolean
    Private m_GPath As String = ""
    ' Workstation settings (Workstation.INI), open to the other parts of this class.
    Friend Settings As New GConfig
    Private ReadOnly m_Error As New GError
    Private ReadOnly m_FSystem As New GFSystem

    ''' <summary>
    ''' Runs once per process; later calls (host and drivers both call it) return True at once.
    ''' False when G7ROOT does not name an existing folder; the message box is left out in batch.
    ''' </summary>
    Public Function Init(Optional ByVal bBatch As Boolean = False, Optional ByVal s1 As String = "", Optional ByVal s2 As String = "") As Boolean
        If m_Init Then Return True
        Dim Root As String = Environment.GetEnvironmentVariable("G7ROOT")
        If String.IsNullOrEmpty(Root) OrElse Not Directory.Exists(Root) Then
            m_Error.InitWithString("G7ROOT does not name the installation folder", GDeclaration.EErrorLevel.Error, "GGBasic", "Init", Root, "", 0)
            Console.Error.WriteLine(m_Error.ToString())
            If Not bBatch Then MsgBox(m_Error.ToString(), MsgBoxStyle.Critical)
            Return False
        End If
        m_GPath = Root
        m_Batch = bBatch
        Settings.Init(ConcatDirectoryFile(GLocalPath, "LocalIni\Workstation.INI"))
        m_Init = True
        Return True
    End Function

    Public ReadOnly Property GPath() As String
        Get
            Return m_GPath
        End Get
    End Property

    Public ReadOnly Property G7Path() As String
        Get
            Return ConcatDirectoryFile(m_GPath, "G7")
        End Get
    End Property

    Public ReadOnly Property GLocalPath() As String
        Get
            Return ConcatDirectoryFile(m_GPath, "Local")
        End Get
    End Property

    Public ReadOnly Property GSharedPath() As String
        Get
            Return ConcatDirectoryFile(m_GPath, "Shared")
        End Get
    End Property

    Public ReadOnly Property GHelpPath() As String
        Get
            Return ConcatDirectoryFile(G7Path, "Help")
        End Get
    End Property

    ''' <summary>
    ''' The active season's label ([Season] Label of Workstation.INI).
    ''' </summary>
    Public ReadOnly Property ActiveSeasonLabel() As String
        Get
            Dim Value As String = ""
            Settings.ReadString("Season", "Label", "", Value, False)
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The workstation key ([Workstation] Key); False when none is set.
    ''' </summary>
    Public Function LockKey(ByRef Key As GBString) As Boolean
        Dim s As String = ""
        LockKey = Settings.ReadString("Workstation", "Key", "", s, False)
        Key = New GBString(s)
    End Function

    ''' <summary>
    ''' The database user and password of this workstation ([Database] UserName, Password), for
    ''' the connect strings of the reports; "" when none is set.
    ''' </summary>
    Public ReadOnly Property UserName() As String
        Get
            Dim Value As String = ""
            Settings.ReadString("Database", "UserName", "", Value, False)
            Return Value
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Dim Value As String = ""
            Settings.ReadString("Database", "Password", "", Value, False)
            Return Value
        End Get
    End Property

    Public ReadOnly Property [Error]() As GError
        Get
            Return m_Error
        End Get
    End Property

    Public ReadOnly Property FSystem() As GFSystem
        Get
            Return m_FSystem
        End Get
    End Property

    ''' <summary>
    ''' Joins a folder and a relative path that may hold backslashes, with this system's separator.
    ''' As on Windows, names are found whatever their case: a part of the path that does not exist
    ''' as written takes the name of the entry that differs from it only in case.
    ''' </summary>
    Public Function ConcatDirectoryFile(ByVal Dir As String, ByVal File As String) As String
        Dim Sep As Char = System.IO.Path.DirectorySeparatorChar
        Dim Result As String = System.IO.Path.Combine(Dir.Replace("\"c, Sep), File.Replace("\"c, Sep).TrimStart(Sep))
        Dim Found As String = If(Result.StartsWith(Sep), Sep.ToString(), "")
        For Each Part As String In Result.Split(New Char() {Sep}, StringSplitOptions.RemoveEmptyEntries)
            Dim Name As String = System.IO.Path.Combine(Found, Part)
            If Not System.IO.File.Exists(Name) AndAlso Not Directory.Exists(Name) AndAlso Directory.Exists(If(Found = "", ".", Found)) Then
                For Each Entry As String In Directory.GetFileSystemEntries(If(Found = "", ".", Found))
                    If String.Equals(System.IO.Path.GetFileName(Entry), Part, StringComparison.OrdinalIgnoreCase) Then Name = System.IO.Path.Combine(Found, System.IO.Path.GetFileName(Entry))
                Next
            End If
            Found = Name
        Next
        Return Found
    End Function

    ''' <summary>
    ''' Text for a quoted string of a report formula: the quote doubled.
    ''' </summary>
    Public Function VBtoCR(ByVal Text As String) As String
        Return Replace(If(Text, ""), "'", "''")
    End Function

    ''' <summary>
    ''' Start-up texts for when no message file could be read yet.
    ''' </summary>
    Public Shared Function MessageForInit(ByVal Id As EInitMessages) As String
        Select Case Id
            Case EInitMessages.EMessageNotFound
                Return "Entry missing in"
            Case EInitMessages.gbLoadConfig
                Return "Configuration could not be loaded for"
            Case EInitMessages.DriverMessagesAccessError
                Return "Driver message file could not be opened"
            Case Else
                Return "Message file could not be opened for"
        End Select
    End Function

End Class
