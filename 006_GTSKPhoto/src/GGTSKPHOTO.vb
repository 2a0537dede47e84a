' Runs a tray-icon background task that, on a timer, opens a database and inserts photos from two
' shared folders, within an optional daily time window. Init must succeed before Run: it reads the
' ini settings and then writes a SQL Server DSN built from the company's configuration. Run shows
' the icon, starts the timer and the form, and then pumps messages until ExitTsk raises bExitApp.
' The shared GGlobal.AppState drives the pause menu, the tray text and the icon through
' DisplayAppState. The tick handler reads its schedule from GGlobal.TSK rather than from this
' instance's own fields.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Windows.Forms
Imports GUI
Imports System.Diagnostics
Imports System.Reflection
Imports System.Drawing

Friend Class GGTSKPhoto

    Public MDataBaseName As String
    Public UAFbect As Byte
    Public UAFadnr As Integer
    Public UAFgrnr As Integer
    Public UAFbtyp As Short
    Public strDSN As String
    Public SqlPassword As String

    Public collExportFiles As New GBasic.GCollectionString

    Public HourStart As Date
    Public HourEnd As Date
    Public bUseHour As Boolean
    Public nRetryMinutes As Short

    Private TimerInterval As Integer

    Private WithEvents MyNotifyIcon As New NotifyIcon
    Private WithEvents MyTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Starts at the default Date value, so the first tick tries to open the database at once; in
    ''' batch mode a failed open pushes it nRetryMinutes into the future.
    ''' </summary>
    Private dtRetryOpenDB As Date
    ''' <summary>
    ''' Set only by ExitTsk and polled by the loop in Run, which performs the actual shutdown.
    ''' </summary>
    Private bExitApp As Boolean

    Private mnuPause As MenuItem
    Private mnuQuit As MenuItem

    ''' <summary>
    ''' A double-click toggles pause exactly like the default menu item.
    ''' </summary>
    Private Sub MyNotityIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyNotifyIcon.DoubleClick
        Call mnuPause_Click(sender, Nothing)
    End Sub

    Public Sub Run()

        Try
            GGlobal.AppState = GDeclaration.eState.EStateRun

            ' The menu must exist before DisplayAppState runs, because that method sets
            ' mnuPause.Enabled.
            Me.MyNotifyIcon.ContextMenu = Me.BuildContextMenu

            Call Me.DisplayAppState()
            Me.MyNotifyIcon.Visible = True

            With Me.MyTimer
                .Interval = Me.TimerInterval
                .Enabled = True
            End With
            Dim TskPhoto As New frmGTSKPhoto
            TskPhoto.Show()

            ' DoEvents lets timer ticks and menu clicks run on this thread, so exit is noticed
            ' within about 500 ms of ExitTsk.
            Do Until Me.bExitApp
                Application.DoEvents()
                Thread.Sleep(500)
            Loop

            Call GGlobal.MIZ.CloseDB()
            Call GGlobal._Trace.Print(GBasicCS.TraceLevel.TRACE, "GTSKPhoto closed")
        Finally
            ' The icon is hidden and disposed even if the loop throws, so no stale tray icon is
            ' left behind.
            With Me.MyNotifyIcon
                .Visible = False

                If Not .Icon Is Nothing Then
                    .Icon.Dispose()
                    .Icon = Nothing
                End If

                .Dispose()

                Me.MyNotifyIcon = Nothing
            End With
        End Try
    End Sub

    Private Function BuildContextMenu() As ContextMenu

        Dim ctxMenu As New ContextMenu
        With ctxMenu
            ' Menu captions come from message entries (0,0) and (0,1); the pause item is the
            ' default item.
            Me.mnuPause = New MenuItem(GGlobal.MMessage.FindMessage(0, 0), AddressOf mnuPause_Click)
            mnuPause.DefaultItem = True
            .MenuItems.Add(Me.mnuPause)

            .MenuItems.Add("-")

            Me.mnuQuit = New MenuItem(GGlobal.MMessage.FindMessage(0, 1), AddressOf mnuQuit_Click)
            .MenuItems.Add(Me.mnuQuit)
        End With

        Return ctxMenu

    End Function

    Public Sub mnuPause_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)

        ' Only Run and Pause toggle; in the OffSchedule or ErrorDB states the state is left
        ' unchanged, and DisplayAppState disables this item anyway.
        Select Case GGlobal.AppState
            Case GDeclaration.eState.EStateRun
                GGlobal.AppState = GDeclaration.eState.EStatePause
            Case GDeclaration.eState.EStatePause
                GGlobal.AppState = GDeclaration.eState.EStateRun
        End Select

        Me.mnuPause.Checked = GGlobal.AppState = GDeclaration.eState.EStatePause
        ' Stopping the timer while paused means no photo processing happens until the state is
        ' resumed.
        Me.MyTimer.Enabled = GGlobal.AppState <> GDeclaration.eState.EStatePause

        Call Me.DisplayAppState()

    End Sub

    Public Sub mnuQuit_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Call Me.ExitTsk()
    End Sub

    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTimer.Tick

        ' Static flag that skips a tick arriving while an earlier one is still in progress; every
        ' exit path below resets it.
        Static bBusy As Boolean

        If bBusy Then Exit Sub
        bBusy = True

        Dim dtAct As Date
        ' TimeOfDay carries no date part, like HourStart and HourEnd parsed from time-only
        ' strings, so the comparisons use the clock time alone.
        dtAct = TimeOfDay

        Dim bActive As Boolean

        If GGlobal.TSK.bUseHour Then
            ' With "07:30-18:00" the task is active from 07:30:00 through 18:00:59, the 59 seconds
            ' covering the whole end minute; with "22:00-06:00" the start is after the end, so
            ' 23:15 and 05:00 are both active.
            If GGlobal.TSK.HourStart <= GGlobal.TSK.HourEnd Then
                bActive = dtAct >= GGlobal.TSK.HourStart And dtAct <= DateAdd(Microsoft.VisualBasic.DateInterval.Second, 59, GGlobal.TSK.HourEnd)
            Else
                bActive = dtAct >= GGlobal.TSK.HourStart Or dtAct <= DateAdd(Microsoft.VisualBasic.DateInterval.Second, 59, GGlobal.TSK.HourEnd)
            End If
        Else
            bActive = True
        End If

        ' Outside the window the state becomes OffSchedule and the database is closed on every
        ' tick.
        If Not bActive Then
            Call GGlobal.SetAppState(GDeclaration.eState.EStateOffSchedule)
            Call GGlobal.MIZ.CloseDB()
            bBusy = False
            Exit Sub
        End If

        If Now >= dtRetryOpenDB Then

            If GGlobal.MIZ.OpenDB() Then
                ' The Control folder (flag True) is processed first; ControlImport (flag False)
                ' runs only if that succeeded and the database is still open, and a False result
                ' from either call ends the task.
                If Not GGlobal.MIZ.InsertPhotos(GGlobal.GSharedPath & "\Photo\Control", True) Then
                    Call Me.ExitTsk()
                ElseIf GGlobal.MIZ.IsDatabaseOpened Then
                    If Not GGlobal.MIZ.InsertPhotos(GGlobal.GSharedPath & "\Photo\ControlImport", False) Then
                        Call Me.ExitTsk()
                    End If
                End If

            Else

                ' On an open failure, interactive mode quits, while batch mode retries after
                ' nRetryMinutes (10 by default).
                If Not GGlobal.bBatchMode Then Call Me.ExitTsk() Else Me.dtRetryOpenDB = DateAdd(Microsoft.VisualBasic.DateInterval.Minute, GGlobal.TSK.nRetryMinutes, Now)

            End If

        End If

        bBusy = False

    End Sub

    ''' <summary>
    ''' Returns False (the function's default value) as soon as a required setting is missing;
    ''' optional settings fall back to defaults, and creating the DSN comes last.
    ''' </summary>
    Public Function Init() As Boolean

        Dim v As Short
        Dim lSection As Short
        Dim sSection() As String = Nothing
        Dim sValues() As String = Nothing
        Dim sValue As String = Nothing
        Dim sHourStart As String
        Dim sHourEnd As String

        With UpgradeSupport.GBasicGBGlobal_definst.GB
            If Not .Init(True, "", "") Then Exit Function
            If Not UpgradeSupport.GGPLApplication_definst.Init() Then Exit Function

            ' Config
            Call GGlobal.Config.Init(UpgradeSupport.GBasicGBGlobal_definst.GB.GPath & "\ini\GTSKPhoto.ini")
            If Not GGlobal.Config.ReadString("Database", "Message", "", Me.MDataBaseName, False) Then Exit Function
            ' The configured message database name is resolved relative to G7Path.
            Me.MDataBaseName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & Me.MDataBaseName

            If Not GGlobal.MMessage.Init(Me.MDataBaseName) Then Exit Function
            ' UAF ID
            If Not GGlobal.Config.ReadInteger("UAF", "bect", 0, v) Then Exit Function
            Me.UAFbect = v
            If Not GGlobal.Config.ReadString("UAF", "adnr", "", sValue, False) Then Exit Function
            ' Under Option Strict Off the string is converted to Integer implicitly, so a
            ' non-numeric value throws InvalidCastException.
            Me.UAFadnr = sValue
            If Not GGlobal.Config.ReadString("UAF", "grnr", "", sValue, False) Then Exit Function
            Me.UAFgrnr = sValue
            If Not GGlobal.Config.ReadInteger("UAF", "btyp", 0, v) Then Exit Function
            Me.UAFbtyp = v

            ' Only the values of the Export section are kept, each trimmed; the keys are ignored.
            If GGlobal.Config.ReadSection("Export", lSection, sSection, sValues) Then
                For v = 0 To lSection - 1
                    Me.collExportFiles.Add(Trim(sValues(v)), Nothing, Nothing, Nothing)
                Next
            End If

            ' Defaults are a 2000 ms timer, DSN "SD370", batch mode on and 10 retry minutes;
            ' failed reads are not treated as errors.
            Call GGlobal.Config.ReadLong("Config", "Timer", 2000, Me.TimerInterval)

            Call GGlobal.Config.ReadString("Config", "DSN", "SD370", Me.strDSN, False)

            Call GGlobal.Config.ReadBoolean("Config", "batch", True, GGlobal.bBatchMode)
            Call GGlobal.Config.ReadInteger("Config", "retry", 10, Me.nRetryMinutes)

            If GGlobal.Config.ReadString("Config", "time", "", sValue, False) Then
                Dim posDash As Integer
                ' The value is split at the first dash; if there is no dash or either half is not
                ' a date, bUseHour stays False and the task is always active.
                posDash = InStr(sValue, "-")
                If posDash <> 0 Then
                    sHourStart = Left(sValue, posDash - 1)
                    sHourEnd = Mid(sValue, posDash + 1)

                    If IsDate(sHourStart) And IsDate(sHourEnd) Then
                        Me.HourStart = sHourStart
                        Me.HourEnd = sHourEnd
                        Me.bUseHour = True
                    End If
                End If
            End If

        End With

        If Not InitDsnSD370() Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Initializes both data layers and copies the shared path and OCC settings into GGlobal. It
    ''' then looks up the company by GD.CompanyCode and saves a DSN named strDSN that points at its
    ''' DAZ server and database.
    ''' </summary>
    Private Function InitDsnSD370() As Boolean
        Dim GSDC_MyCompany As GSDControl.GACSkiCompany
        Dim DAZDsn As GBasic.GDsn
        Dim GD As GData.GGData
        Dim oGDGlobal As New GData.GDGlobal
        GD = oGDGlobal.GD
        If Not GD.Init() Then Exit Function

        Dim GSDC As GSDControl.GGSDControl
        Dim oGSDGlobal As New GSDControl.GSDGlobal
        GSDC = oGSDGlobal.GGSDC
        If Not GSDC.Init() Then Exit Function

        ' The tick handler later builds the two photo folders under this shared path.
        GGlobal._GSharedPath = GD.GSharedPath
        GGlobal._UseOcc = GSDC.UseOcc
        GGlobal._OccRegionId = GSDC.CommonConfig.RegionId

        GSDC_MyCompany = New GSDControl.GACSkiCompany
        ' The lookup fails if the company is not found or either DAZ value is empty; both
        ' connections are closed before returning False.
        If Not GSDC_MyCompany.Find(GD.CompanyCode) OrElse String.IsNullOrEmpty(GSDC_MyCompany.DAZServer.Value) OrElse String.IsNullOrEmpty(GSDC_MyCompany.DAZDatabase.Value) Then
            MsgBox("DAZ connection is not configured yet : Check configuration in Access Adapter module")
            GD.DisconnectDB()
            GSDC.DisconnectDB()
            Return False
        End If

        SqlPassword = GSDC.CommonConfig.SqlPassword
        DAZDsn = New GBasic.GDsn
        DAZDsn.InitSQLServer(strDSN, GSDC_MyCompany.DAZServer.Value, GSDC_MyCompany.DAZDatabase.Value)
        If Not DAZDsn.Save(False) Then
            GD.DisconnectDB()
            GSDC.DisconnectDB()
            Return False
        End If

        GD.DisconnectDB()
        GSDC.DisconnectDB()
        Return True
    End Function

    ''' <summary>
    ''' Run uses the application's default name and icon; each other state appends a message text
    ''' and an icon embedded in this assembly.
    ''' </summary>
    Public Sub DisplayAppState()

        Dim sAppName As String = UpgradeSupport.GGPLApplication_definst.GetApplicationName(GPLApplication.ApplicationEnum.TSKPhoto)
        Dim ioIcon As Icon = UpgradeSupport.GGPLApplication_definst.GetApplicationIcon(GPLApplication.ApplicationEnum.TSKPhoto)

        Select Case GGlobal.AppState
            Case GDeclaration.eState.EStatePause
                sAppName = sAppName & " - " & GGlobal.MMessage.FindMessage(0, 2)
                ioIcon = GGUI.LoadIconFromAssembly("TskPhotoPause.ico", System.Reflection.Assembly.GetExecutingAssembly)
            Case GDeclaration.eState.EStateOffSchedule
                sAppName = sAppName & " - " & GGlobal.MMessage.FindMessage(0, 3)
                ioIcon = GGUI.LoadIconFromAssembly("TskPhotoOff.ico", System.Reflection.Assembly.GetExecutingAssembly)
            Case GDeclaration.eState.EStateErrorDB
                sAppName = sAppName & " - " & GGlobal.MMessage.FindMessage(0, 4)
                ioIcon = GGUI.LoadIconFromAssembly("TskPhotoError.ico", System.Reflection.Assembly.GetExecutingAssembly)
        End Select

        With Me.MyNotifyIcon
            .Text = sAppName
            .Icon = ioIcon
        End With

        ' The pause item is usable only in Run or Pause, so an off-schedule or error state cannot
        ' be toggled from the menu.
        Me.mnuPause.Enabled = GGlobal.AppState = GDeclaration.eState.EStateRun Or GGlobal.AppState = GDeclaration.eState.EStatePause

    End Sub

    ''' <summary>
    ''' Sets the flag only; the database is closed and the icon removed once Run's loop exits.
    ''' </summary>
    Public Sub ExitTsk()
        Me.bExitApp = True
    End Sub

End Class
