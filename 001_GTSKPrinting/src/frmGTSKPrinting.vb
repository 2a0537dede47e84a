' Runs the printing task as a hidden form that lives in the notification area and polls for print
' requests on a timer. On load it builds the tray menu with one item per printer in _printers,
' then the admin save toggle, pause and quit; it sets the timer interval from TimerValue and hides
' the form. Each tick takes at most one request from FindRequest, hands it to TreatRequest, and
' counts it toward an occasional forced garbage collection. Pausing is tracked by shared flags for
' menu, configuration and file pauses; handlers change them and call UpdateContext, while SetPause
' shows a mode through the icon, tooltip and pause check mark.
Option Strict Off
Option Explicit On

Imports GDevice.GDev
Imports GBasicCS.GConfig
Imports GBasicCS.GMessages
Imports GBasicCS.GUtil
Imports GPLApplication.GHTML


Friend Class frmGTSKPrinting
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' Values start at 0; BuildContextMenu passes the literals 3, 4 and 5, which match EmnuSave,
	''' EmnuPause and EmnuQuit, and SetPause looks up EPause (6), so reordering members changes
	''' which text those lookups return.
	''' </summary>
	Public Enum ELabel
		ECantLoadTwice
		EmnuOpen
		EmnuConfig
		EmnuSave
		EmnuPause
		EmnuQuit
		EPause
	End Enum

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ' Instance of the class hosting the menu
    Private WithEvents mnuContextMain As System.Windows.Forms.ContextMenu


    ''' <summary>
    ''' Kept as fields so the handlers and SetPause reach the items BuildContextMenu creates;
    ''' mnuSave stays Nothing unless the admin menu is shown.
    ''' </summary>
    Dim mnuSave, mnuPause As System.Windows.Forms.MenuItem
    Dim mnuQuit As System.Windows.Forms.MenuItem

    ''' <summary>
    ''' Counts handled requests, not ticks, between memory checks.
    ''' </summary>
    Private counterGarbageCollector As Integer = 0
    Const MyDomain = 0

    ''' <summary>
    ''' Set while a tick is working; it blocks re-entry into the tick and makes RefreshContextMenu
    ''' disable the menu.
    ''' </summary>
    Dim bTreatRequest As Boolean

    ''' <summary>
    ''' Double-clicking the tray icon acts exactly like choosing the pause item.
    ''' </summary>
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        mnuPause_Click(Nothing, New System.EventArgs())
    End Sub


    ''' <summary>
    ''' A menu pause can always be lifted here, but a new one is refused while a config or file
    ''' pause is active; e.g. with bPausedByFile set and bPausedByMenu clear, a click changes
    ''' nothing.
    ''' </summary>
    Public Sub mnuPause_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        'quand on arrete on ne peut pas relancer par la menu
        'quand c'est par la config seulement, quand c'est par la config et la restaure des fichiers on ne peut pas relancer
        If bPausedByMenu Then
            bPausedByMenu = False
            UpdateContext()
        Else
            If Not (bPausedByConfig Or bPausedByFile) Then
                bPausedByMenu = True
                UpdateContext()
            End If
        End If

    End Sub

    Public Sub mnuPrinter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim selectedItem As System.Windows.Forms.MenuItem
        Dim aPrinter As GDevice.GPrinterDriver
        selectedItem = CType(eventSender, System.Windows.Forms.MenuItem)
        ' Index is the item's position in the menu, which equals the printer's position in
        ' _printers only because BuildContextMenu adds printer items first and in collection
        ' order.
        aPrinter = _printers(selectedItem.Index)

        ' The config pause brackets the call, so UpdateContext sees it and the menu is disabled
        ' while the printer is configured and tested.
        bPausedByConfig = True
        UpdateContext()
        aPrinter.ConfigureAndTest()
        bPausedByConfig = False
        UpdateContext()
    End Sub

    Public Sub mnuQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ExitTask()
    End Sub

    Public Sub mnuSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        ' Flag and check mark are flipped separately; both start from bSaveRequest in
        ' BuildContextMenu, so they stay in step.
        bSaveRequest = Not bSaveRequest
        mnuSave.Checked = Not mnuSave.Checked
    End Sub

    Private Sub tmrGTSKPrinting_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrGTSKPrinting.Tick
        Dim aRequest As GDevice.GRequest

        If bTreatRequest Then Exit Sub
        bTreatRequest = True
        Try

            aRequest = FindRequest()
            ' Nothing means no request was found; the memory check advances only after a handled
            ' request.
            If Not aRequest Is Nothing Then
                TreatRequest(aRequest)
                HandleGarbageCollector()
            End If

        Finally
            ' Cleared in Finally so an exception in FindRequest or TreatRequest does not lock the
            ' timer out for good.
            bTreatRequest = False
        End Try
    End Sub
    ''' <summary>
    ''' On every 100th call it measures the managed heap in MB and forces a full collection only
    ''' above 200; e.g. 250 MB on the 100th call collects and traces before and after, while 150 MB
    ''' just resets the counter.
    ''' </summary>
    Private Sub HandleGarbageCollector()

        Const CSTTimeBeforeTriggeringCollector As Integer = 100
        Const CSTGCMaxMemory As Double = 200

        counterGarbageCollector = counterGarbageCollector + 1
        If counterGarbageCollector < CSTTimeBeforeTriggeringCollector Then Exit Sub
        counterGarbageCollector = 0

        ' False reads the size without forcing a collection; dividing by 1024*1024 gives
        ' megabytes.
        Dim gcmemorybefore As Double = GC.GetTotalMemory(False) / (1024 * 1024)

        If gcmemorybefore <= CSTGCMaxMemory Then Exit Sub

        GC.Collect()
        GC.WaitForPendingFinalizers()

        ' True lets GetTotalMemory wait for collection before measuring, so the figure reflects
        ' what was freed.
        Dim gcmemoryafter As Double = GC.GetTotalMemory(True) / (1024 * 1024)

        Trace(GBasicCS.TraceLevel.Init, "GarbageCollector - Before:{0:F0}MB - After:{1:F0}MB", gcmemorybefore, gcmemoryafter)

    End Sub
    Private Sub frmGTSKPrinting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        StartIcon()

        ' A TimerValue of 0 or less falls back to 100 ms.
        tmrGTSKPrinting.Interval = IIf(TimerValue > 0, TimerValue, 100)
        tmrGTSKPrinting.Enabled = True

        UpdateContext()
        ' Hiding the form leaves only the tray icon visible.
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Any mode other than Run shows the pause icon and appends the pause label to the tooltip;
    ''' only PausedByMenu checks the pause item.
    ''' </summary>
    Public Sub SetPause(ByVal mode As DMain.TskModeEnum)

        Dim aIcon As System.Drawing.Icon

        mnuPause.Checked = (mode = DMain.TskModeEnum.PausedByMenu)

        With MyNotifyIcon

            ' The old icon is captured before being replaced so its handle can be disposed
            ' afterwards.
            aIcon = .Icon
            ' The tooltip is reset to the bare name on every call, so the pause suffix is never
            ' appended twice.
            .Text = UpgradeSupport.GGPLApplication_definst.GetApplicationName(GPLApplication.ApplicationEnum.GTSKPrinting)
            If (mode = DMain.TskModeEnum.Run) Then
                .Icon = UpgradeSupport.GGPLApplication_definst.GetApplicationIcon(GPLApplication.ApplicationEnum.GTSKPrinting)
            Else
                .Text &= " - " & DMain.MMessage.FindMessage(0, ELabel.EPause)
                .Icon = GUI.GGUI.LoadIconFromAssembly("Printer_Pause.ico", Me.GetType().Assembly)
            End If

            If Not (aIcon Is Nothing) Then
                aIcon.Dispose()
                aIcon = Nothing
            End If
        End With

    End Sub

    ''' <summary>
    ''' Assigning the WithEvents field hooks its Popup handler; each call also adds another
    ''' DoubleClick handler, so it runs once, from Load.
    ''' </summary>
    Private Sub StartIcon()
        Dim aIcon As System.Drawing.Icon

        ' Display in the Context Menu the list of printers available

        mnuContextMain = BuildContextMenu()

        ' Minimum set-up for the notification icon

        With MyNotifyIcon
            aIcon = .Icon
            .Icon = UpgradeSupport.GGPLApplication_definst.GetApplicationIcon(GPLApplication.ApplicationEnum.GTSKPrinting)
            .Visible = True
            .ContextMenu = mnuContextMain
            .Text = UpgradeSupport.GGPLApplication_definst.GetApplicationName(GPLApplication.ApplicationEnum.GTSKPrinting)
            If Not (aIcon Is Nothing) Then
                aIcon.Dispose()
                aIcon = Nothing
            End If
        End With

        AddHandler MyNotifyIcon.DoubleClick, AddressOf NotifyIcon1_DoubleClick

    End Sub

    ''' <summary>
    ''' Printer items come first so their Index matches _printers; pause is the default item, shown
    ''' in bold.
    ''' </summary>
    Private Function BuildContextMenu() As System.Windows.Forms.ContextMenu
        ' Create the context menu on the fly
        Dim menu As New ContextMenu
        Dim mnuItem As MenuItem
        Dim aPrinter As GDevice.GPrinterDriver
        Dim param As GBasic.GBString

        ' For each printer in the collection
        For Each aPrinter In _printers
            ' A fresh GBString per printer first holds the full Param text, then the shortened
            ' text used in the label.
            param = New GBasic.GBString


            Dim device, options As String
            device = ""
            options = ""
            param.Value = aPrinter.Printer.Param
            param.Separate(",", device, options, CompareMethod.Binary)

            ' DISC or KB shows only the options, a leading underscore is dropped, a device without
            ' options shows alone, and anything else shows the full Param; e.g. device "_LPT1"
            ' gives "LPT1".
            If device = "DISC" Or device = "KB" Then
                param.Value = options
            ElseIf device.StartsWith("_") Then
                param.Value = Mid(device, 2)
            ElseIf IsNumeric(device) And options = "" Then
                param.Value = device
            ElseIf options = "" Then
                param.Value = device
            Else
                param.Value = aPrinter.Printer.Param
            End If

            ' E.g. code "01", name "Office" and parameter "LPT1" give "01 - Office (LPT1)"; an
            ' empty parameter drops the brackets.
            Dim label = aPrinter.Printer.LocalPrinterCode & " - " & aPrinter.Printer.PrinterName
            If Not String.IsNullOrEmpty(param.Value) Then label = label & " (" & param.Value & ")"
            ' Add an item to activate the printer
            mnuItem = New MenuItem(label, AddressOf mnuPrinter_Click)
            menu.MenuItems.Add(mnuItem)

        Next

        ' Add a separator
        menu.MenuItems.Add("-")

        If bShowMenuAdmin Then
            mnuSave = New MenuItem(DMain.MMessage.FindMessage(0, 3), AddressOf mnuSave_Click)
            mnuSave.Checked = bSaveRequest
            menu.MenuItems.Add(mnuSave)
        End If

        mnuPause = New MenuItem(DMain.MMessage.FindMessage(0, 4), AddressOf mnuPause_Click)
        mnuPause.DefaultItem = True
        menu.MenuItems.Add(mnuPause)

        ' Add a separator
        menu.MenuItems.Add("-")

        ' Add a specific item to exit
        mnuQuit = New MenuItem(DMain.MMessage.FindMessage(0, 5), AddressOf Me.mnuQuit_Click)

        menu.MenuItems.Add(mnuQuit)

        Return menu
    End Function

    ''' <summary>
    ''' Refreshed on every popup so the enabled state reflects the flags at the moment the menu
    ''' opens.
    ''' </summary>
    Private Sub mnuContextMain_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContextMain.Popup
        RefreshContextMenu()
    End Sub

    Private Sub RefreshContextMenu()
        Dim menuItem As System.Windows.Forms.MenuItem

        For Each menuItem In MyNotifyIcon.ContextMenu.MenuItems
            ' Every item, quit included, is disabled during a config or file pause or while a
            ' request is handled; a menu pause alone disables nothing, so it can still be lifted.
            menuItem.Enabled = Not bPausedByConfig And Not bPausedByFile And Not bTreatRequest
        Next
    End Sub

End Class
