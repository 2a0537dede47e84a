''' <summary>
''' The framework object: installation paths, workstation settings, the last error and the file
''' system helper. Everything comes from the tree named by the environment variable G7ROOT:
''' G7ROOT itself (GPath), G7ROOT\G7 (G7Path), G7ROOT\Local (GLocalPath), G7ROOT\Shared
''' (GSharedPath); the workstation key is read from GLocalPath\LocalIni\Workstation.INI.
''' </summary>
Public Class GGBasic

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
    ' Workstation settings (Workstation.INI)
    Private ReadOnly Settings As New GConfig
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

    ''' <summary>
    ''' Records a start-up error as the framework's last error; it is also shown unless the
    ''' framework was started in batch mode.
    ''' </summary>
    Public Sub ErrorInitMessage(ByVal Message As String, ByVal ClassName As String, ByVal MethodName As String)
        m_Error.InitWithString(Message, GDeclaration.EErrorLevel.Error, ClassName, MethodName, "", "", 0)
        Console.Error.WriteLine(m_Error.ToString())
        If Not m_Batch Then MsgBox(m_Error.ToString(), MsgBoxStyle.Exclamation)
    End Sub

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
    ''' The working folder of the program, offered by its save dialogs.
    ''' </summary>
    Public ReadOnly Property GCurrentPath() As String
        Get
            Return Directory.GetCurrentDirectory()
        End Get
    End Property

    ' A setting of Workstation.INI; "" when none is set
    Private Function Setting(ByVal Section As String, ByVal Key As String) As String
        Dim Value As String = ""
        Settings.ReadString(Section, Key, "", Value, False)
        Return Value
    End Function

    ''' <summary>
    ''' Code of the active season ([Season] Active of Workstation.INI); "" when none is set.
    ''' </summary>
    Public ReadOnly Property ActiveSeasonCode() As String
        Get
            Return Setting("Season", "Active")
        End Get
    End Property

    ''' <summary>
    ''' The active season's label ([Season] Label of Workstation.INI).
    ''' </summary>
    Public ReadOnly Property ActiveSeasonLabel() As String
        Get
            Return Setting("Season", "Label")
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
            Return Setting("Database", "UserName")
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return Setting("Database", "Password")
        End Get
    End Property

    ' Database user of the access-control SQL databases ([SDControl] User of Workstation.INI).
    Public ReadOnly Property SDControlUserName() As String
        Get
            Return Setting("SDControl", "User")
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

    ' Splits a full path into its folder (without the last separator) and its file name.
    Public Sub AnalyzePath(ByVal Path As String, ByRef Directory As String, ByRef FileName As String)
        Dim Pos As Integer = Path.LastIndexOfAny(New Char() {"\"c, "/"c})
        Directory = Path.Substring(0, Math.Max(Pos, 0))
        FileName = Path.Substring(Pos + 1)
    End Sub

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

    ''' <summary>
    ''' Writes the picture of the file Source into Destination, turned by Direction degrees
    ''' clockwise (0, 90, 180 or 270) and then sized Width by Height pixels, as a BMP (of 24-bit
    ''' colours for BMP24Bits). False when the source cannot be read or the result not written.
    ''' </summary>
    Public Shared Function ConvertPicture(ByVal Source As String, ByVal Destination As String, ByVal Format As GDeclaration.EPictureFormat, ByVal Width As Integer, ByVal Height As Integer, ByVal Direction As Integer) As Boolean
        Try
            Using Picture As New System.Drawing.Bitmap(Source.Replace("\"c, Path.DirectorySeparatorChar))
                Select Case Direction
                    Case 90 : Picture.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
                    Case 180 : Picture.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipNone)
                    Case 270 : Picture.RotateFlip(System.Drawing.RotateFlipType.Rotate270FlipNone)
                End Select
                Using Sized As New System.Drawing.Bitmap(Picture, Width, Height), Result As System.Drawing.Bitmap = Sized.Clone(New System.Drawing.Rectangle(0, 0, Width, Height), If(Format = GDeclaration.EPictureFormat.BMP24Bits, System.Drawing.Imaging.PixelFormat.Format24bppRgb, Sized.PixelFormat))
                    Result.Save(Destination.Replace("\"c, Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Bmp)
                End Using
            End Using
            Return True
        Catch ex As Exception
            Call (New GBGlobal).GB.Error.InitWithString("Picture not converted", GDeclaration.EErrorLevel.Error, "GGBasic", "ConvertPicture", Source, ex.Message, 0)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The printed form of a ticket's serial number, "AAA-BBBBBBK-R": its first 3 digits, the next
    ''' 6 followed by the Luhn key of those 9 digits, then the digits left (the random key). A
    ''' serial number of fewer than 9 digits, or holding anything but digits, is answered as it
    ''' is. The form is the same for keycards (bKeycard) and paper tickets.
    ''' </summary>
    Public Shared Function FormatSerialNumberWithLuhnKey(ByVal SerialNumber As String, ByVal bKeycard As Boolean) As String
        If SerialNumber Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(SerialNumber, "^[0-9]{9,}$") Then Return SerialNumber
        Dim Sum As Integer = 0
        For i As Integer = 0 To 8
            ' From the right, every other digit starting with the last one is doubled.
            Dim Digit As Integer = If((8 - i) Mod 2 = 0, 2, 1) * (AscW(SerialNumber(i)) - AscW("0"c))
            Sum += Digit \ 10 + Digit Mod 10
        Next
        Return SerialNumber.Substring(0, 3) & "-" & SerialNumber.Substring(3, 6) & ((10 - Sum Mod 10) Mod 10) & "-" & SerialNumber.Substring(9)
    End Function

End Class
