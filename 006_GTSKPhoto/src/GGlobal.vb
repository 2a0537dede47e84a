' Holds the process-wide state and helpers for the GTSKPhoto program: the TSK controller, the
' batch-mode flag, the shared path, occupancy settings, the configuration and messages objects,
' and the trace. Main allows a single running instance, initialises TSK, makes sure the
' Photo\ControlExport and Photo\ControlSkip folders exist, and then hands control to TSK.Run. The
' error helpers always write to the trace and show a dialog only when not in batch mode. The file
' helpers use them, so a failed move or delete is reported the same way. ExportPhoto uses
' TSK.collExportFiles to decide whether a photo is moved into ControlExport or deleted.
Option Explicit On

Imports GDeclaration
Imports GUI
Imports System.IO
Imports System.Windows.Forms

Imports GBasic


Friend Module GGlobal

    Public TSK As GGTSKPhoto
    Public MIZ As New SD350

    Public AppState As eState

    'Batch Mode 
    Public bBatchMode As Boolean
    ''' <summary>
    ''' The backing fields stay public, so other code can set them while callers read through the
    ''' read-only properties.
    ''' </summary>
    Public _GSharedPath As String
    Public ReadOnly Property GSharedPath() As String
        Get
            GSharedPath = _GSharedPath
        End Get
    End Property

    'Occupancy Global
    Public _OccRegionId As Integer
    Public ReadOnly Property OccRegionId() As Integer
        Get
            OccRegionId = _OccRegionId
        End Get
    End Property

    Public _UseOcc As Boolean
    Public ReadOnly Property UseOcc() As Boolean
        Get
            UseOcc = _UseOcc
        End Get
    End Property
    'End of Occupancy global

    'Config and messages
    Public Config As New GConfig
    Public MMessage As New GMMessage


    Private Enum ELabel As Integer
        EErrCopyOrMoveFile = 0
    End Enum

    'TSK Trace 
    Public _Trace As New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.GTSKPhoto)

#Region " Main "
    <STAThread()> _
    Public Sub Main()

        Try


            ' GetProcessesByName also returns this process, so an upper bound above 0 means
            ' another copy is already running and this one quits.
            If (UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0) Then
                Exit Sub
            End If

            TSK = New GGTSKPhoto

            ' A failed Init ends Main, and the Finally block still disposes the resource manager.
            If (Not TSK.Init()) Then Exit Sub

            'Start GTSKPhoto
            _Trace.Print(GBasicCS.TraceLevel.Info, "GTSKPhoto started (DSN={0}) {1}", TSK.strDSN, CStr(IIf(bBatchMode, "Batch", "")))

            ' CreateDirectory does nothing when the folder exists, so it is safe on each start;
            ' ExportPhoto depends on ControlExport being present.
            Directory.CreateDirectory(GSharedPath & "\Photo\ControlExport")
            Directory.CreateDirectory(GSharedPath & "\Photo\ControlSkip")

            TSK.Run()

        Finally
            Torvozo.Internationalization.ResourceFileManager.MyInstance.Dispose()
        End Try

    End Sub
#End Region

#Region " GError "

    '--------------------------------------------------------------------------------
    ' Log Last error in File
    '--------------------------------------------------------------------------------
    '
    Public Sub LogGError(Optional ByVal msg As String = Nothing)

        ' A missing prefix adds nothing, and a given prefix gets a trailing space. The message
        ' then reads: prefix, message text, optional <Info>, System, (ErrNumber), <Class>,
        ' <Method>.
        If msg Is Nothing Then
            msg = String.Empty
        Else
            msg = msg & " "
        End If
        Dim err As GError = UpgradeSupport.GBasicGBGlobal_definst.GB.Error

        msg += err.Message.Message
        If (err.Info <> "") Then
            msg = msg & " <" & err.Info & ">"
        End If
        msg = msg & " " & err.System & " (" & err.ErrNumber & ") <" & err.Class & "> <" & err.Method & ">"
        err = Nothing

        _Trace.Print(GBasicCS.TraceLevel.ExceptionCatch, msg)
    End Sub

    '----------------------------------------------------------------------------------------------
    ' Log Last error in File + Display 
    '----------------------------------------------------------------------------------------------
    Public Sub DisplayErrorAndLog()
        Call LogGError()
        If Not bBatchMode Then
            Call GErrorMessage.Display(UpgradeSupport.GBasicGBGlobal_definst.GB.Error, True, "")
        End If
    End Sub

    '----------------------------------------------------------------------------------------------
    ' Log Last error (with message) in File + Display 
    '----------------------------------------------------------------------------------------------
    Public Sub DisplayMsgBoxAndLog(ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = vbOKOnly, Optional ByVal Title As String = "")
        _Trace.Print(GBasicCS.TraceLevel.ExceptionCatch, Prompt)
        If Not bBatchMode Then
            If Title <> "" Then
                ' Adding SystemModal to the caller's buttons keeps the box above other windows.
                MsgBox(Prompt, Buttons Or MsgBoxStyle.SystemModal, Title)
            Else
                MsgBox(Prompt, Buttons Or MsgBoxStyle.SystemModal)
            End If
        End If
    End Sub

#End Region

#Region " File Operation "

    '----------------------------------------------------------------------------------------------
    ' Move strFileSrc to strFileDest
    ' Delete strFileSrc if strFileDest already exists
    ' Return False if operation failed
    '----------------------------------------------------------------------------------------------
    Public Function MoveFile(ByVal strFileSrc As String, ByVal strFileDest As String) As Boolean

        On Error GoTo Handler

        ' Dir returns "" when the destination is missing, so the source is renamed, which moves
        ' it. If the destination exists, the source is deleted instead, and clearing strFileDest
        ' keeps the arrow out of any error text.
        If Dir(strFileDest) = "" Then

            Rename(strFileSrc, strFileDest)

        Else

            strFileDest = ""
            Kill(strFileSrc)

        End If

        Return True

        Dim errMsg As String
' Any error jumps here, gets reported, and the function ends with its default value False.
Handler:

        errMsg = "Function <MoveFile> :" & Err.Description & " (" & Err.Number & ")  File=" & strFileSrc
        If strFileDest <> "" Then errMsg = errMsg & " -> " & strFileDest
        Call DisplayMsgBoxAndLog(MMessage.FindMessage(2, 0) & vbNewLine & errMsg)

    End Function

    '----------------------------------------------------------------------------
    ' KillFile  
    '----------------------------------------------------------------------------
    '   strFile is the filename to delete
    '   Return False if operation failed
    '----------------------------------------------------------------------------
    '
    Public Function KillFile(ByVal strFile As String) As Boolean

        On Error GoTo Handler

        Kill(strFile)
        Return True

        Dim errMsg As String

Handler:

        ' loop_nbr keeps its value across Resume within one call. Failures 1 to 3 each show a
        ' message, pause, and retry Kill. The fourth failure falls through and returns False.
        Dim loop_nbr As Integer

        loop_nbr += 1
        errMsg = "Function <KillFile> " & loop_nbr & "/3 :" & Err.Description & " (" & Err.Number & ")" & " File=" & strFile
        Call DisplayMsgBoxAndLog(MMessage.FindMessage(2, 0) & vbNewLine & errMsg)
        If loop_nbr <= 3 Then

            Sleep(20000)
            Resume

        End If

    End Function
#End Region

    Public Function ExportPhoto(path As String) As Boolean

        Dim fi As New FileInfo(path)

        ' A name that matches a filter is moved into ControlExport under the same name, and any
        ' other file is deleted.
        If IsFileToExport(fi.Name) Then
            Return MoveFile(path, GSharedPath & "\Photo\ControlExport\" + fi.Name)
        Else
            Return KillFile(path)
        End If

    End Function
    ' Return False if the file matches none of the export filters
    Private Function IsFileToExport(strFilename As String) As Boolean
        Dim _filtre As String
        ' The collection is indexed from 1. An empty collection matches nothing, so every file is
        ' deleted.
        For i As Integer = 1 To TSK.collExportFiles.Count
            _filtre = TSK.collExportFiles(i)

            ' Like applies VB wildcard patterns such as * and ?; the first match wins.
            If (strFilename Like _filtre) Then
                Return True
            End If
        Next

        Return False
    End Function
    '-----------------------------------------------------------------------------------------------
    ' Set AppState and call DisplayAppState
    '-----------------------------------------------------------------------------------------------
    Public Sub SetAppState(ByVal NewState As eState)

        ' TSK.DisplayAppState runs only when the state really changes.
        If AppState <> NewState Then
            AppState = NewState
            TSK.DisplayAppState()
        End If

    End Sub

End Module
