' Builds a configuration and test dialog for a ticket printer and encoder, reached through the
' public ObjPr object and the global GGlobal._bll device layer. The Parameters tab copies recycle,
' pre-insert and delete-expired checkboxes between a GParam, the shared configuration and optional
' files. The Tests tab feeds a ticket from the source chosen in cmbSource, then prints, erases,
' reads or ejects it with the strobe values from the numeric controls, appending each result code
' to txtDisplay. Every UI string is fetched through GGlobal.MMessage with message domain MyDomain
' and an EGSD360CFG id. The caller must set ObjPr before the form loads, because Load reads
' ObjPr.Param and polls versions through ObjPr.Co370.
Imports GDevice
Imports GData
Imports GBasicCS
Imports GKDLibCS
Imports GSDKeyD
Imports GSDControl
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class frmConfigureAndTest
    Inherits System.Windows.Forms.Form
#Region "Declaration"

#Region "Declaration Enum"
    ''' <summary>
    ''' Message ids looked up with FindMessage in domain MyDomain. The numbers have gaps, so they
    ''' are lookup keys and not a dense range. fraPrint and fraErase share their names with frame
    ''' controls, and LoadMessages uses them as EGSD360CFG.fraPrint and EGSD360CFG.fraErase.
    ''' </summary>
    Enum EGSD360CFG
        EGCCaption = 0
        EGCVersion = 1
        EGCDefault = 3
        EGCClearList = 5
        EGCMetamorphosis = 6 ' Appliquer le metamorphisme
        EGCSrcBack = 7
        EGCSrcFront = 8
        EGCSrcStack1 = 9
        EGCSrcStack2 = 10
        EGCSrcStack3 = 11
        EGCStrobePrint = 14
        EGCStrobeErase = 15
        EGCStrobeFastErase = 17
        EGCcmdLoadFirmware = 21
        EGCPrintTest = 22
        EGCSource = 23
        EGCSrcExternal = 24
        EGCcmdRecycle = 25
        EGCcmdRepair = 26
        EGCEnterSerialNumber = 27
        EGCRepair = 28
        EGCPrint = 30
        EGCErase = 31
        EGCEject = 32
        EGCTestGeometrie = 33
        EGCTestBlack = 34
        EGCTestFonts = 35
        EGCTestLittle = 36
        EGCTestBig = 37
        EGCTestTicket = 38
        EGCTestMotifs = 39
        EGCcmdRead = 40
        EGCcmdSendBinaryFile = 41
        EGCcmdLoadFrom = 43
        EGCcmdSaveAs = 44
        EGCfrmAutoRecycle = 45
        EGCCardNumber = 46
        EGCTestDateHour = 47
        EGCchkPreInsert = 48
        EGCtabParameters = 49
        EGCtabTests = 50
        EGCtabVersions = 51
        EGCcmdClean = 53
        EGCfrmResult = 54
        EGCcmdSendEscapeCommand = 55
        EGCEnterEscapeCommand = 58
        EGCRepaired = 59
        EGCNotRepaired = 60
        EGCInvalidLuhnKey = 61
        EGCUpdateSucceded = 62
        EGCUpdateFailed = 63
        EGCUpdateInitError = 64
        EGCNumberOfRecycledKeycard = 65
        EGCEraseLength = 66
        EGCApplicationIDCardOK = 68
        EGCApplicationIDCardNotOK = 69
        EGCchkDeleteExpiredLevels = 72
        EGCTestBlackDiagonal = 73
        EGCTestLineHor = 74
        EGCTestLineVer = 75
        EGCTestBigSquare = 76
        EGCTestFontsBC = 77
        EGCPrinterType = 78
        EGCPrinterTX = 79
        EGCPrinterTD = 80
        EGCSerialNumber = 81
        EGCNumberOfStacks = 82
        EGCFirmwaresVersions = 83
        EGCBarCodeReader = 84
        EGCBarCodeReaderPresent = 85
        EGCBarCodeReaderMissing = 86
        EGCPWMMotorSpeed = 87
        EGCHeadResistance = 88
        EGCCounters = 89
        EGCCounterTotal = 90
        EGCCounterPrint = 91
        EGCCounterErase = 92
        EGCCounterMetamorphosis = 93
        EGCcmdHeadState = 94
        EGCcmdReadAll = 100
        fraPrint = 101
        fraErase = 102
    End Enum
#End Region

    ''' <summary>
    ''' Printer object that owns the coder link (Co370), the current parameters (Param) and the
    ''' configuration (Config). It must be assigned before Load, since nearly every handler
    ''' dereferences it.
    ''' </summary>
    Public ObjPr As GGSD360

    Dim Password As String
    ''' <summary>
    ''' Holds the last serial number typed into the repair prompt, so the next prompt opens with it
    ''' as the default text.
    ''' </summary>
    Dim LastSerialNumber As String

#Region "Declaration ClearAuthorizationCard"
    'true si la carte connectée a l'autorisation suffisante pour faire le clear
    Dim bConnectedAsAdministrator As Boolean
    'true si frmClear appelée pour faire le clear
    Dim bModeClearAuthorization As Boolean
    ''' <summary>
    ''' Message domain passed to every FindMessage call in this form. Together with an EGSD360CFG
    ''' value it selects the localized string.
    ''' </summary>
    Const MyDomain As Integer = 5
#End Region
#End Region


#Region "Methods"

    ''' <summary>
    ''' Changing any persisted checkbox turns the Defaults button back on. cmdDefault_Click turns it
    ''' off again after it reapplies the defaults.
    ''' </summary>
    Private Sub chkDeleteExpiredLevels_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkDeleteExpiredLevels.CheckStateChanged
        If Not Me.cmdDefault.Enabled Then Me.cmdDefault.Enabled = True
    End Sub


    Private Sub chkPreInsert_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkPreInsert.CheckStateChanged
        If Not Me.cmdDefault.Enabled Then Me.cmdDefault.Enabled = True
    End Sub

    ''' <summary>
    ''' Same rule as the other checkbox handlers: any edit re-enables cmdDefault so the user can
    ''' revert to the defaults.
    ''' </summary>
    Private Sub chkRecycleBack_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkRecycleBack.CheckStateChanged
        If Not Me.cmdDefault.Enabled Then Me.cmdDefault.Enabled = True
    End Sub


    Private Sub chkRecycleFront_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkRecycleFront.CheckStateChanged
        If Not Me.cmdDefault.Enabled Then Me.cmdDefault.Enabled = True
    End Sub

    Private Sub chkRecycleStack1_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkRecycleStack1.CheckStateChanged
        If Not Me.cmdDefault.Enabled Then Me.cmdDefault.Enabled = True
    End Sub


    Private Sub chkRecycleStack2_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkRecycleStack2.CheckStateChanged
        If Not Me.cmdDefault.Enabled Then Me.cmdDefault.Enabled = True
    End Sub


    Private Sub chkRecycleStack3_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkRecycleStack3.CheckStateChanged
        If Not Me.cmdDefault.Enabled Then Me.cmdDefault.Enabled = True
    End Sub

    Private Sub chkRecycleUp_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkRecycleUp.CheckStateChanged
        If Not Me.cmdDefault.Enabled Then Me.cmdDefault.Enabled = True
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Closes without saving. Only cmdOK writes the checkbox values back to ObjPr.Config.
        Me.Close()
    End Sub

    Private Sub cmdClean_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdClean.Click
        Dim CoErr As Integer

        ' Sends the escape command "KW " followed by the current updCleanHead value. For example,
        ' a value of 3 sends "KW 3". The integer the call returns is logged next to the button
        ' caption.
        CoErr = ObjPr.Co370.SendEscapeCommand("KW " & Me.updCleanHead.Value)

        Me.Display(Me.cmdClean.Text & " : " & CoErr)

    End Sub

    Private Sub cmdClear_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdClear.Click
        ' Empties only the log text box. Coder state and form settings are untouched.
        Me.txtDisplay.Text = ""
    End Sub

    Private Sub cmdDefault_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdDefault.Click
        ' Defaults are applied first and the button is disabled afterwards. ApplyValues changes
        ' checkbox states and fires the CheckStateChanged handlers, which would otherwise leave
        ' the button enabled.
        InitDefaultValue()
        Me.cmdDefault.Enabled = False
    End Sub

    Private Sub cmdEject_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdEject.Click
        Dim CoMDIVal As Integer
        Dim bConnected As Boolean = False

        ' The cmbSource index follows the item order set in LoadMessages: 0 front, 1 external, 2
        ' back, and 3 to 5 stacks 1 to 3, which exist only when NBTrays > 1. So index 4 selects
        ' tray 2, index 2 feeds a ticket with automatic entry, and index 0 feeds one with no entry
        ' source.
        If GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 3 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(1, True)
            'sel 300 1 '1: tray front
        ElseIf GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 4 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(2, True)
            'sel 300 2 '2: tray back
        ElseIf GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 5 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(3, True)
            'sel 300 3 '3: tray up
        ElseIf Me.cmbSource.SelectedIndex = 1 Then
            ' For the external source no ticket is fed or ejected. Only a blank line is logged.
            ' The button is also disabled for this index by cmbSource_SelectedIndexChanged.
            bConnected = True
        ElseIf Me.cmbSource.SelectedIndex = 2 Then
            'sel 10 40 450 'get Ticket from Pusher with ParentPath in the Product Directory
            CoMDIVal = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY)
        Else
            'sel 10 0 450 'get Ticket from Pusher
            CoMDIVal = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_NO_ENTRY)
        End If

        ' The fetch result is logged for every fed source, including tray selections. The tray
        ' result is written to CoMDIVal just as a GetTicket result would be.
        If bConnected = False Then
            Display("GetTicket: " & CoMDIVal)
        End If

        ' The ticket is ejected only when the fetch returned 0. On a fetch error nothing was taken
        ' in, so nothing is pushed out.
        If (CoMDIVal = 0 And bConnected = False) Then
            CoMDIVal = ObjPr.Co370.CO_ExitTicket()
            'sel 257 0
            Display(cmdEject.Text & ": " & CoMDIVal)
        End If

        Display("")

    End Sub

    Private Sub cmdErase_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdErase.Click
        Dim CoMDIVal As Integer

        ' Same source-to-index mapping as cmdEject. For index 1 CoMDIVal keeps its initial 0, so
        ' the erase runs on whatever card is already in the reader.
        If GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 3 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(1, True)
            'sel 300 1 '1: tray front
        ElseIf GGlobal.NBTrays > 1 And
        Me.cmbSource.SelectedIndex = 4 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(2, True)
            'sel 300 2 '2: tray back
        ElseIf GGlobal.NBTrays > 1 And
            Me.cmbSource.SelectedIndex = 5 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(3, True)
            'sel 300 3 '3: tray up
        ElseIf Me.cmbSource.SelectedIndex = 1 Then
            'n'entre pas de ticket car clear globale non previsible, pas de parentPath.
        Else
            If Me.cmbSource.SelectedIndex = 2 Then
                'sel 10 40 450 'get Ticket from Pusher with ParentPath in the Product Directory
                CoMDIVal = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY)
            Else
                'sel 10 0 450 'get Ticket from Pusher
                CoMDIVal = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_NO_ENTRY)
            End If
        End If

        ' Erases only after a successful fetch or selection. This handler does not call
        ' CO_ExitTicket afterwards.
        If CoMDIVal = 0 Then
            CoMDIVal = EraseTicketThermoRewrite()
            Display(cmdErase.Text & ": " & CoMDIVal)
        End If

        Display("")

    End Sub


    ''' <summary>
    ''' Wraps ObjPr.EraseTicketThermoRewrite with the strobe and erase-length values currently shown
    ''' on the form. It returns the coder's integer result unchanged.
    ''' </summary>
    Private Function EraseTicketThermoRewrite() As Integer

        Return ObjPr.EraseTicketThermoRewrite(Me.GetPrintParameters(), True)

    End Function

    Private Sub cmdLoadFirmware_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdLoadFirmware.Click

        Dim frmDialog As System.Windows.Forms.OpenFileDialog
        Dim Path As String
        Dim bret As Boolean

        lblResult.Text = ""

        ' The dialog has no filter, so any file the user picks is handed to the firmware updater.
        frmDialog = New System.Windows.Forms.OpenFileDialog

        If frmDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        Me.Refresh()
        Path = frmDialog.FileName

        ' Stops quietly if the chosen path no longer exists, before the device layer is
        ' disconnected.
        If System.IO.File.Exists(Path) = False Then Exit Sub

        Cursor = System.Windows.Forms.Cursors.WaitCursor

        'déconnecte l'appli
        GGlobal._bll.Disconnect()

        ' The update is sent through ObjPr while the application layer is disconnected. The
        ' Boolean result selects the success or failure message, and the file path is appended to
        ' it.
        bret = frmFirmwareUpdate.UpdateSingleFirmware(ObjPr, New GFirmwareUpdate(frmDialog.FileName))

        If bret = True Then
            lblResult.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCUpdateSucceded) & " " & Path
        Else
            lblResult.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCUpdateFailed) & " " & Path
        End If

        'reconnecte l'appli
        Try
            ' Reconnection is attempted whatever the update result was. A connection error is
            ' shown in a message box instead of escaping the handler, and the cursor is then
            ' reset.
            GGlobal._bll.Connect()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub cmdLoadFrom_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdLoadFrom.Click
        Dim Param As GParam
        Dim frmDialog As OpenFileDialog
        Dim Cfg As GBasic.GConfig

        ' Enabled before the dialog opens, so Defaults stays available even if the user cancels.
        Me.cmdDefault.Enabled = True

        frmDialog = New OpenFileDialog

        If frmDialog.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        ' Reads a GParam from the chosen file and shows it in the checkboxes only. Nothing reaches
        ' ObjPr.Config until OK is clicked.
        Cfg = New GBasic.GConfig
        Cfg.Init(frmDialog.FileName)

        Param = New GParam
        Param.Load(Cfg)

        Me.ApplyValues(Param)
    End Sub

    Private Sub cmdPrintTest_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintTest.Click
        Dim CoMDIVal As Integer
        Dim sback As String

        ' Same source-to-index mapping as the other test buttons. Index 1 leaves CoMDIVal at 0 and
        ' prints on the card already present.
        If GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 3 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(1, True)
            'sel 300 1 '1: tray front
        ElseIf GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 4 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(2, True)
            'sel 300 2 '2: tray back
        ElseIf GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 5 Then
            CoMDIVal = ObjPr.Co370.CO_SelectTray(3, True)
            'sel 300 3 '3: tray up
        ElseIf Me.cmbSource.SelectedIndex = 1 Then
            'n'entre pas de ticket car clear externe non previsible, pas de parentPath.
        Else
            If Me.cmbSource.SelectedIndex = 2 Then
                'sel 10 40 450 'get Ticket from Pusher with ParentPath in the Product Directory
                CoMDIVal = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY)
            Else
                'sel 10 0 450 'get Ticket from Pusher
                CoMDIVal = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_NO_ENTRY)
            End If
        End If

        ' A failed fetch stops the test before any preheating or printing command is sent.
        If CoMDIVal <> 0 Then
            Display("Error GetTicket: " & CoMDIVal)
            Exit Sub
        End If

        ' The strobe values are captured once and reused for preheating, for PrintTicket or
        ' ApplyStrobe, and for the choice of test branch.
        Dim pparam As PrintParameters = Me.GetPrintParameters()

        CoMDIVal = Me.PreparePrintTicket(pparam)


        If CoMDIVal <> 0 Then
            Display("Error SetPreheating: " & CoMDIVal)
            ' On a preheating error a fed ticket is ejected. For the external source (index 1)
            ' nothing was fed, so nothing is ejected.
            If Me.cmbSource.SelectedIndex <> 1 Then ObjPr.Co370.CO_ExitTicket()
            Exit Sub
        End If

        ' Test index 0 builds an information page in the coder's drawing layer and then prints it.
        ' Every other index sends a test pattern command instead.
        If Me.cmbPrintTest.SelectedIndex = 0 Then

            ' The layer is cleared so earlier drawings do not mix into this page.
            CoMDIVal = ObjPr.Co370.CO_ClearLayer()
            ' The first DrawText argument acts as the row and decreases down the page (75, 70, 67
            ' and so on). The second argument is the column: labels sit at 5, values at 25 or 37,
            ' and firmware lines at 9.
            Me.DrawText(75, 5, VB6.Format(Now(), "dd/mm/yyyy"))
            Me.DrawText(75, 25, VB6.Format(Now(), "hh:mm:ss"))
            Me.DrawText(70, 5, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCPrinterType))
            If GGlobal.IsPrinterTX Then
                Me.DrawText(70, 25, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCPrinterTX))
            Else
                Me.DrawText(70, 25, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCPrinterTD))
            End If
            Me.DrawText(67, 5, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSerialNumber))
            ' The printer version is polled with PV_ALL_VERSION and drawn in the row labelled as
            ' the serial number.
            sback = ObjPr.Co370.CO_PollPrinterVersion(CO_PRINTERVERSION.PV_ALL_VERSION) 'On rappelle la version de l'imprimante pour rafraichir toutes les versions
            Me.DrawText(67, 25, sback)
            Me.DrawText(64, 5, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCNumberOfStacks))
            ' The tray count read from the coder is drawn as text beside the stacks label.
            Me.DrawText(64, 25, ObjPr.Co370.CO_ReadNbTrays())
            Me.DrawText(59, 5, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCBarCodeReader))
            ' A result of 0 counts as a scanner being present. Any other code draws the missing
            ' message.
            CoMDIVal = ObjPr.Co370.CO_CheckBarcodeScanner()
            If CoMDIVal = 0 Then 'si scanner
                Me.DrawText(59, 37, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCBarCodeReaderPresent))
            Else
                Me.DrawText(59, 37, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCBarCodeReaderMissing))
            End If
            Me.DrawText(54, 5, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCHeadResistance))
            ' The reply to the "KA 3" parameter query is drawn in the value column beside the head
            ' resistance label. The counter rows below follow the same pattern with "KA 9" to "KA
            ' 12", and the motor speed row uses "KA 20".
            sback = ObjPr.Co370.GetParameter("KA 3")
            Me.DrawText(54, 37, sback)
            Me.DrawText(50, 5, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCFirmwaresVersions))
            ' Three separate version strings are drawn on consecutive rows 47, 44 and 41, each
            ' indented to column 9.
            sback = ObjPr.Co370.CO_PollPrinterVersion(CO_PRINTERVERSION.PV_PRINTHEAD)
            Me.DrawText(47, 9, sback)
            sback = ObjPr.Co370.CO_PollPrinterVersion(CO_PRINTERVERSION.PV_PUSHER_TRAYCOVER)
            Me.DrawText(44, 9, sback)
            sback = ObjPr.Co370.CO_PollPrinterVersion(CO_PRINTERVERSION.PV_ERASE_PRINT_TONER_CARTRIDGES)
            Me.DrawText(41, 9, sback)

            Me.DrawText(24, 5, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCPWMMotorSpeed))
            sback = ObjPr.Co370.GetParameter("KA 20")
            Me.DrawText(24, 37, sback)

            Me.DrawText(20, 5, GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCounters))
            Me.DrawText(17, 5, "  " & GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCounterTotal))
            sback = ObjPr.Co370.GetParameter("KA 9")
            Me.DrawText(17, 37, sback)

            Me.DrawText(15, 5, "  " & GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCounterPrint))
            sback = ObjPr.Co370.GetParameter("KA 10")
            Me.DrawText(15, 37, sback)

            Me.DrawText(13, 5, "  " & GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCounterErase))
            sback = ObjPr.Co370.GetParameter("KA 11")
            Me.DrawText(13, 37, sback)

            Me.DrawText(11, 5, "  " & GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCounterMetamorphosis))
            sback = ObjPr.Co370.GetParameter("KA 12")
            Me.DrawText(11, 37, sback)

            ' The line command differs by printer type: "L 60 0 50 639 1" for TX and "L 40 0 36
            ' 383 1" otherwise.
            If GGlobal.IsPrinterTX Then
                CoMDIVal = ObjPr.Co370.SendEscapeCommand("L 60 0 50 639 1")
                'sel 301 60 0 50 639 1 'Nouvelle marge pour que le ticket soit alligné bord haut du plateau
            Else
                CoMDIVal = ObjPr.Co370.SendEscapeCommand("L 40 0 36 383 1")
                'sel 301 40 0 36 383 1'ligne de 40mm
            End If
            CoMDIVal = ObjPr.Co370.CO_DrawPoint(1023, 639) 'on inscrit un point en haut à droite du ticket pour "arreter" le plateau en haut pour l'écriture (lancement sans capteur)

            ' The composed layer is printed with the captured strobe values. False is passed,
            ' whereas the erase path passes True.
            CoMDIVal = ObjPr.PrintTicket(pparam, False)

        Else
            ' The strobe settings are applied before the built-in pattern command, so the pattern
            ' prints with the values from the form.
            CoMDIVal = ObjPr.ApplyStrobe(pparam, False)

            ' The index is shifted by one, so the second list entry (index 1) is Case 2 and sends
            ' "K testkarte 4". Index 9, the last entry, sends "K testkarte 9".
            Select Case Me.cmbPrintTest.SelectedIndex + 1
                Case 2
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 4")
                Case 3
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 1")
                Case 4
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 2")
                Case 5
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 3")
                Case 6
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 5")
                Case 7
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 6")
                Case 8
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 7")
                Case 9
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 8")
                Case 10
                    CoMDIVal = ObjPr.Co370.SendEscapeCommand("K testkarte 9")
            End Select
        End If

        Display("")

    End Sub

    ''' <summary>
    ''' Draws one text item at a fixed font height of 1.65 through DrawTextMM.
    ''' </summary>
    Private Sub DrawText(ByVal x As Integer, ByVal y As Integer, ByVal text As String)


        Dim pt As New PrintTextParam
        With pt
            .FontHeight = 1.65F
        End With
        ' Exceptions are discarded, so one field that fails to draw does not stop the rest of the
        ' information page.
        Try
            ObjPr.Co370.DrawTextMM(text, New System.Drawing.PointF(x, y), pt)
        Catch ex As Exception
        End Try
    End Sub


    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Persists the checkboxes into the printer's shared configuration before the dialog
        ' reports OK to its caller.
        Me.GetAndSaveValues(Me.ObjPr.Config)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the eight persisted checkboxes into a new GParam and saves it into the given config.
    ''' The strobe and erase controls are not part of what is saved. Both OK and Save As use this
    ''' method, so files written by Save As have the same shape that cmdLoadFrom reads back.
    ''' </summary>
    Private Sub GetAndSaveValues(ByVal cfg As GBasic.GConfig)
        Dim ParamCfg As GParam

        ParamCfg = New GParam

        ParamCfg.DeleteExpiredLevels = Me.chkDeleteExpiredLevels.Checked
        ParamCfg.PreInsert = Me.chkPreInsert.Checked
        ParamCfg.RecycleBack = Me.chkRecycleBack.Checked
        ParamCfg.RecycleFront = Me.chkRecycleFront.Checked
        ParamCfg.RecycleStack1 = Me.chkRecycleStack1.Checked
        ParamCfg.RecycleStack2 = Me.chkRecycleStack2.Checked
        ParamCfg.RecycleStack3 = Me.chkRecycleStack3.Checked
        ParamCfg.RecycleUp = Me.chkRecycleUp.Checked
        ParamCfg.Save(cfg)

    End Sub

    ''' <summary>
    ''' Appends a line instead of reassigning Text. It moves the caret to the end and replaces the
    ''' empty selection, so earlier output is kept. An empty string adds a blank separator line.
    ''' </summary>
    Private Sub Display(ByVal st As String)
        With Me.txtDisplay
            .SelectionStart = .Text.Length
            .SelectedText = st & vbCrLf
        End With
    End Sub

    ''' <summary>
    ''' Formatting overload. For example, "  Level {0}: {1} - {2}" with 2, 5, 7 logs "  Level 2: 5 -
    ''' 7". A single-string call resolves to the plain overload above.
    ''' </summary>
    Private Sub Display(ByVal format As String, ByVal ParamArray params() As Object)
        Display(String.Format(format, params))
    End Sub

    ''' <summary>
    ''' Loads the GParam defaults and shows them. Like cmdLoadFrom, it does not write the
    ''' configuration.
    ''' </summary>
    Private Sub InitDefaultValue()
        Dim ParamCfg As GParam
        ParamCfg = New GParam
        ParamCfg.LoadDefaultValues()
        ApplyValues(ParamCfg)
    End Sub

    Private Sub LoadMessages()
        Me.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCaption)
        Me.cmdVersions.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCVersion)
        Me.cmdDefault.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCDefault)

        Me.cmdClear.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCClearList)
        ' The OK, Cancel and Clear captions come from the shared GUI translator rather than this
        ' form's domain. The Clear caption set here replaces the one assigned two lines earlier.
        Me.cmdOK.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGGOK)
        Me.cmdCancel.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGGCancel)
        Me.cmdClear.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGGClear)
        Me.chkMetamorphosis.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCMetamorphosis)
        Me.lblPrintStrobe.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCStrobePrint)
        Me.lblEraseStrobe.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCStrobeErase)
        Me.lblFastEraseStrobe.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCStrobeFastErase)
        Me.lblEraseLength.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCEraseLength)
        Me.cmdLoadFirmware.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdLoadFirmware)

        Me.fraTest.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCPrintTest)

        Me.cmdSendEscapeCommand.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdSendEscapeCommand)
        Me.cmdHeadState.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdHeadState)
        Me.lblSource.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSource)

        ' The order in which items are added defines the cmbSource indexes that every test handler
        ' tests. With one tray only indexes 0 to 2 exist.
        Me.cmbSource.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcFront))
        Me.cmbSource.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcExternal))
        Me.cmbSource.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcBack))
        If GGlobal.NBTrays > 1 Then
            Me.cmbSource.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcStack1))
            Me.cmbSource.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcStack2))
            Me.cmbSource.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcStack3))
        End If

        ' The order here defines cmbPrintTest indexes. Index 0 is the date/hour information page,
        ' and the next nine map to the Case 2 to Case 10 pattern commands in cmdPrintTest_Click.
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestDateHour))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestBlack))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestBlackDiagonal))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestGeometrie))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestLittle))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestBig))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestLineHor))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestLineVer))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestBigSquare))
        Me.cmbPrintTest.Items.Add(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCTestFonts))

        Me.cmdPrintTest.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCPrint)
        Me.cmdErase.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCErase)
        Me.cmdEject.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCEject)
        Me.cmdRead.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdRead)
        Me.cmdReadAll.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdReadAll)

        Me.cmdSave.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdSaveAs)
        Me.frmAutoRecycle.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCfrmAutoRecycle)
        Me.chkRecycleUp.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcExternal)
        Me.chkRecycleBack.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcBack)
        Me.chkRecycleFront.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcFront)
        Me.chkRecycleStack1.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcStack1)
        Me.chkRecycleStack2.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcStack2)
        Me.chkRecycleStack3.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCSrcStack3)
        Me.chkPreInsert.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCchkPreInsert)
        Me.chkDeleteExpiredLevels.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCchkDeleteExpiredLevels)
        ' Tab pages are addressed by position, so the designer order of SSTab1 must stay
        ' Parameters, Tests, Versions.
        Me.SSTab1.TabPages.Item(0).Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCtabParameters)
        Me.SSTab1.TabPages.Item(1).Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCtabTests)
        Me.SSTab1.TabPages.Item(2).Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCtabVersions)
        Me.cmdLoadFrom.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdLoadFrom)
        Me.cmdSaveAs.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdSaveAs)
        Me.cmdClean.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdClean)
        Me.cmdRepair.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdRepair)
        Me.frmRepairResult.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCfrmResult)
        Me.lblResult.Text = ""
        Me.fraPrint.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.fraPrint)
        Me.fraErase.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.fraErase)
    End Sub


    Private Sub cmdRead_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdRead.Click
        Dim bConnected As Boolean = False

        Dim dir As GKDLibCS.Directory
        Dim cerr As Integer

        ' Same source mapping as the other handlers. For index 1 bConnected is set and no ticket
        ' is fed, so MakeReadingUnit is asked for a reader unit that treats the card as already
        ' connected.
        If GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 3 Then
            cerr = ObjPr.Co370.CO_SelectTray(1, True)
            'sel 300 1 '1: tray front
        ElseIf GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 4 Then
            cerr = ObjPr.Co370.CO_SelectTray(2, True)
            'sel 300 2 '2: tray back
        ElseIf GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 5 Then
            cerr = ObjPr.Co370.CO_SelectTray(3, True)
            'sel 300 3 '3: tray up
        ElseIf Me.cmbSource.SelectedIndex = 1 Then
            'Ne pas entrer de ticket car carte déjà dans le lecteur.
            bConnected = True
            cerr = 0
        Else
            If Me.cmbSource.SelectedIndex = 2 Then
                'Sel 10 40 470
                cerr = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY)
            Else
                'sel 10 0 470 'get Ticket from Pusher
                cerr = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_NO_ENTRY)
            End If
        End If

        ' A fetch failure is logged with its numeric code and the read is skipped.
        If cerr <> CO_ERROR.CO_OK Then
            Display("Get Ticket error: " & CInt(cerr))
            Exit Sub
        End If

        Try
            ' Read flags come from GAccessControl, so the entries returned depend on the current
            ' access rights.
            dir = CType(GGlobal._bll, BLLDevice).ReadDirectory(BLLDevice.MakeReadingUnit(bConnected), GSDControl.GAccessControl.GetBllReadFlags)

        Catch ex As Exception
            ' On a read failure the exception is turned into a device status string. A fed ticket
            ' is ejected before returning, so a failed read does not leave the card in the
            ' machine.
            Display(New GSDKeyD.DevStatusAndInfo(ex).ToString())
            If bConnected = False Then
                cerr = ObjPr.Co370.CO_ExitTicket()
            End If
            Exit Sub
        End Try

        Me.Display(dir.Descriptor.ToStringWithLuhnNumber)

        ' Each serial property name is padded to 25 characters, so the values line up in one
        ' column after the tab.
        Dim serialInfo() As GSDKeyD.DisplayProperty = GSDKeyD.GKDEncode.GetSerialNumberInfo(dir)
        For Each serialProperty As GSDKeyD.DisplayProperty In serialInfo
            Me.Display(vbTab & serialProperty.Name.PadRight(25) & ": " & serialProperty.Value)
        Next

        'lecture et affichage des niveaux de la carte
        For Each lvl As DirectoryEntry In dir.Entries
            Me.Display("  Level {0}: {1} - {2}", lvl.LayerNumber, lvl.ApplicationNumber, lvl.CompanyNumber)
        Next

        ' Only tickets this handler fed are ejected. An external card stays where it was.
        If bConnected = False Then
            'Sel 257 0
            cerr = ObjPr.Co370.CO_ExitTicket()
        End If

        Display("")
    End Sub

    Private Sub cmdRepair_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdRepair.Click
        Dim CardNumberString As String
        Dim sn As String
        Dim cardtype As Integer
        Dim sncardtype As String
        Dim snCardNumber As UInt64

        lblResult.Text = ""

        ' recupération des infos de la carte connectée
        sn = InputBox(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCEnterSerialNumber), GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCRepair), LastSerialNumber)

        If sn = "" Then Exit Sub

        LastSerialNumber = sn

        sncardtype = ""
        CardNumberString = ""

        ' The serial number is checked before any device call. When the check fails, the label
        ' shows the invalid Luhn key message.
        If GGSDControl.CheckSerialNumber(sn, sncardtype, CardNumberString, cardtype) = False Then
            lblResult.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCardNumber) & " " & sn & " : " & GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCInvalidLuhnKey)
            Exit Sub
        End If

        Try
            ' Parse throws on an empty or non-numeric number string, and CByte throws when the
            ' card type is outside 0 to 255. Both failures land in the Catch and are reported as
            ' not repaired along with the exception text.
            snCardNumber = UInt64.Parse(CardNumberString)

            ' The repair always targets the card in the connected reader. Nothing is fed or
            ' ejected here.
            CType(GGlobal._bll, BLLDevice).RepairKeyCard(GKDLibCS.ReadingUnit.Connected, CByte(sncardtype), snCardNumber)
            lblResult.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCardNumber) & " " & sn & " => " & GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCRepaired)

        Catch ex As Exception
            lblResult.Text = GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCCardNumber) & " " & sn & " => " & GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCNotRepaired) & " " & ex.Message
        End Try

    End Sub

    Private Sub cmdSaveAs_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdSaveAs.Click
        Dim frmDialog As SaveFileDialog
        Dim Cfg As GBasic.GConfig

        frmDialog = New SaveFileDialog

        If frmDialog.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        Cfg = New GBasic.GConfig
        ' The flag is set before Init, so it is in effect when the config binds to the chosen
        ' file.
        Cfg.bUseOpenFile = True
        Cfg.Init(frmDialog.FileName)

        Me.GetAndSaveValues(Cfg)

    End Sub

    Private Sub cmdSendEscapeCommand_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdSendEscapeCommand.Click
        Dim s As String
        Dim ret As String
        Dim n As Integer

        ' The typed text is sent as-is through GetParameter, and the coder's reply is logged
        ' between angle brackets.
        s = InputBox(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCEnterEscapeCommand), GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCcmdSendEscapeCommand), "")
        If s = "" Then Exit Sub
        ret = ObjPr.Co370.GetParameter(s)
        Me.Display(GGlobal.MMessage.FindMessage(MyDomain, EGSD360CFG.EGCfrmResult) & " <" & ret & "> : " & n)
    End Sub

    Private Sub cmdHeadState_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdHeadState.Click
        Dim frm As frmThermalHeadStatus
        frm = New frmThermalHeadStatus()
        Try
            ' Shown modally. Finally disposes the form even if ShowDialog throws.
            frm.ShowDialog()
        Finally
            frm.Dispose()
        End Try
    End Sub

    Private Sub cmdVersions_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdVersions.Click
        Dim i As Integer
        Dim sper As String
        Dim sbll As String

        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' The box is cleared and DoEvents is called so the empty box repaints before the slower
        ' version polls start.
        Me.txtVersions.ResetText()

        Application.DoEvents()


        ' Polls coder version selectors 0 to 4, then encoder library versions 0 to 1, appending
        ' each raw string between angle brackets.
        For i = 0 To 4
            sper = ObjPr.Co370.CO_PollPrinterVersion(i)
            DisplayVersion("Version CO (" & i & ") <" & sper & ">")
        Next


        For i = 0 To 1
            sbll = CType(GGlobal._bll, BLLDevice).GetKDVersion(CType(i, KDVersionEnum)) & " "
            DisplayVersion("Version KD (" & i & ") <" & sbll & ">")
        Next
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub DisplayVersion(ByVal msg As String)
        With Me.txtVersions
            .SelectionStart = .Text.Length
            .SelectedText = msg & vbCrLf
        End With
    End Sub

    Private Sub frmConfigureAndTest_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Messages must load first. They fill cmbSource and cmbPrintTest, and the SelectedIndex =
        ' 0 assignments below would fail on empty lists.
        Me.LoadMessages()
        Me.SSTab1.SelectedIndex = 0

        bConnectedAsAdministrator = False
        Password = "PASSWORD_PLACEHOLDER"

        ' The stack recycle checkboxes are shown only for multi-tray printers, matching the stack
        ' items LoadMessages adds to cmbSource.
        If GGlobal.NBTrays > 1 Then
            chkRecycleStack1.Visible = True
            chkRecycleStack2.Visible = True
            chkRecycleStack3.Visible = True
        Else
            chkRecycleStack1.Visible = False
            chkRecycleStack2.Visible = False
            chkRecycleStack3.Visible = False
        End If

        Dim p As GParam = Me.ObjPr.Param
        ' Shows the printer's current parameters. If this changes a checkbox, the
        ' CheckStateChanged handlers enable cmdDefault.
        Me.ApplyValues(p)

        ' True resets every strobe control to its coder default, not to a previously edited value.
        Me.InitCoderSettings(True)

        Me.cmbPrintTest.SelectedIndex = 0
        ' Selecting index 0 raises SelectedIndexChanged, which enables the feed-dependent buttons
        ' for the front source.
        Me.cmbSource.SelectedIndex = 0

        Me.cmdVersions_Click(Me.cmdVersions, New System.EventArgs)

    End Sub

    ''' <summary>
    ''' Copies a GParam into the checkboxes. On single-tray printers the hidden stack boxes keep
    ''' whatever state they had.
    ''' </summary>
    Private Sub ApplyValues(ByVal ParamCfg As GParam)
        Me.chkPreInsert.Checked = ParamCfg.PreInsert
        Me.chkDeleteExpiredLevels.Checked = ParamCfg.DeleteExpiredLevels
        Me.chkRecycleUp.Checked = ParamCfg.RecycleUp
        Me.chkRecycleFront.Checked = ParamCfg.RecycleFront
        Me.chkRecycleBack.Checked = ParamCfg.RecycleBack
        If GGlobal.NBTrays > 1 Then
            Me.chkRecycleStack1.Checked = ParamCfg.RecycleStack1
            Me.chkRecycleStack2.Checked = ParamCfg.RecycleStack2
            Me.chkRecycleStack3.Checked = ParamCfg.RecycleStack3
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Defaults to the application's current path and a name of "Expl_Client_" plus an
        ' eight-digit yyyyMMdd date and ".txt".
        SaveFileDialog1.InitialDirectory = UpgradeSupport.GBasicGBGlobal_definst.GB.GCurrentPath

        SaveFileDialog1.FileName = "Expl_Client_" & Format(Now, "yyyyMMdd") & ".txt"

        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            Try
                Dim str As String = Me.txtDisplay.Text
                ' Writes the whole log text. An I/O error is shown in a message box instead of
                ' propagating.
                System.IO.File.WriteAllText(SaveFileDialog1.FileName, str)
            Catch ex As System.Exception
                Windows.Forms.MessageBox.Show(ex.Message)
            End Try

        End If

    End Sub

#Region "Read"
    Private Sub cmdReadAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReadAll.Click
        Dim cerr As CO_ERROR
        Dim entrysource As CO_ENTRYSOURCE
        Dim dir As GKDLibCS.Directory

        Me.txtDisplay.Text = ""

        ' Optimized print mode is switched off before the batch loop starts feeding cards.
        ObjPr.Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OP_OFF)

        ' Each fed source records the entry source to reuse for later cards. Tray selections reuse
        ' automatic entry. Index 1 sets nothing, and cmbSource_SelectedIndexChanged disables this
        ' button for that index.
        If GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 3 Then
            cerr = ObjPr.Co370.CO_SelectTray(1, True)
            entrysource = CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY
        ElseIf GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 4 Then
            cerr = ObjPr.Co370.CO_SelectTray(2, True)
            entrysource = CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY
        ElseIf GGlobal.NBTrays > 1 And Me.cmbSource.SelectedIndex = 5 Then
            cerr = ObjPr.Co370.CO_SelectTray(3, True)
            entrysource = CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY
        ElseIf Me.cmbSource.SelectedIndex = 1 Then
        Else
            If Me.cmbSource.SelectedIndex = 2 Then
                cerr = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY)
                entrysource = CO_ENTRYSOURCE.CO_ES_AUTOMATIC_ENTRY
            Else
                cerr = ObjPr.Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ES_NO_ENTRY)
                entrysource = CO_ENTRYSOURCE.CO_ES_NO_ENTRY
            End If
        End If

        ' Loops card by card. Each pass reads the card, ejects it and fetches the next one from
        ' the same source, until an eject or fetch returns anything other than CO_OK, for example
        ' when the source runs empty.
        While cerr = CO_ERROR.CO_OK

            Try
                ' Reads with ConnectedAndNotRecycled. A read exception is logged and the loop
                ' still ejects the card and continues.
                dir = CType(GGlobal._bll, BLLDevice).ReadDirectory(GKDLibCS.ReadingUnit.ConnectedAndNotRecycled, GAccessControl.GetBllReadFlags)
                Me.Display(dir.Descriptor.ToStringWithLuhnNumber)

            Catch ex As Exception
                Display("Read Error: " & New GSDKeyD.DevStatusAndInfo(ex).ToString())
            End Try

            ' sel 257 0 'unload
            cerr = ObjPr.Co370.CO_ExitTicket()
            If cerr = CO_ERROR.CO_OK Then cerr = ObjPr.Co370.CO_GetTicket(entrysource)
            ' Repaints each pass so the growing log stays visible while the loop holds the UI
            ' thread.
            Me.Refresh()
        End While

        Display("")
    End Sub

#End Region

    ''' <summary>
    ''' Packs the metamorphosis flag, the print, erase and fast-erase strobes, a fixed 0 and the
    ''' erase length into a PrintParameters. The NumericUpDown decimals are converted with
    ''' Convert.ToInt32.
    ''' </summary>
    Private Function GetPrintParameters() As PrintParameters

        Return New PrintParameters(Me.chkMetamorphosis.Checked, _
                                   Convert.ToInt32(Me.updPrintStrobe.Value), _
                                   Convert.ToInt32(Me.updEraseStrobe.Value), _
                                   Convert.ToInt32(Me.updFastEraseStrobe.Value), _
                                   0, Convert.ToInt32(Me.updEraseLength.Value))

    End Function

    Private Sub chkMetamorphosis_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMetamorphosis.CheckedChanged
        ' False keeps the user's current strobe values when they fit the newly selected ranges.
        Me.InitCoderSettings(False)
    End Sub

    Private Sub InitCoderSettings(ByVal bReset As Boolean)

        ' The fast-erase strobe is editable only with metamorphosis on. With it on, the print
        ' strobe takes its range from FastPrintStrobe instead of PrintStrobe.
        Me.updFastEraseStrobe.Enabled = Me.chkMetamorphosis.Checked
        Me.lblFastEraseStrobe.Enabled = Me.chkMetamorphosis.Checked
        If Me.chkMetamorphosis.Checked Then
            Me.InitNumericUpDown(Me.updPrintStrobe, CoderFamily.Coder370TX.FastPrintStrobe, bReset)
        Else
            Me.InitNumericUpDown(Me.updPrintStrobe, CoderFamily.Coder370TX.PrintStrobe, bReset)
        End If
        Me.InitNumericUpDown(Me.updEraseStrobe, CoderFamily.Coder370TX.EraseStrobe, bReset)
        Me.InitNumericUpDown(Me.updFastEraseStrobe, CoderFamily.Coder370TX.FastEraseStrobe, bReset)


    End Sub

    ''' <summary>
    ''' Applies one CoderSetting to a spinner. bReset starts from the default, otherwise from the
    ''' current value. Any value outside [MinValue, MaxValue] falls back to the default. For
    ''' example, a current 60 against a range of 10 to 50 becomes DefaultValue.
    ''' </summary>
    Private Sub InitNumericUpDown(ByVal updown As NumericUpDown, _
                                  ByVal coderSetting As CoderSetting, _
                                  ByVal bReset As Boolean)

        Dim val As Integer
        If bReset Then
            val = coderSetting.DefaultValue
        Else
            val = Convert.ToInt32(updown.Value)
        End If
        If val < coderSetting.MinValue OrElse val > coderSetting.MaxValue Then
            val = coderSetting.DefaultValue
        End If
        ' The bounds are set before Value. Value has already been brought into range, so the
        ' assignment cannot fall outside the new limits.
        updown.Minimum = coderSetting.MinValue
        updown.Maximum = coderSetting.MaxValue
        updown.Value = val

    End Sub

    Private Sub cmbSource_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSource.SelectedIndexChanged

        ' Index 1 is the external source. Batch read, erase, eject and the print and erase frames
        ' all depend on feeding a ticket, so they are disabled for it.
        Dim bDisabled As Boolean = (Me.cmbSource.SelectedIndex = 1)
        Me.cmdReadAll.Enabled = Not bDisabled
        Me.cmdErase.Enabled = Not bDisabled
        Me.cmdEject.Enabled = Not bDisabled
        Me.fraPrint.Enabled = Not bDisabled
        Me.fraErase.Enabled = Not bDisabled

    End Sub

    ''' <summary>
    ''' Turns preheating on or off to match the metamorphosis flag and returns the coder's code when
    ''' it is non-zero. When metamorphosis is on, frmWait.CheckTemperature is called before
    ''' returning 0.
    ''' </summary>
    Private Function PreparePrintTicket(ByVal pparams As PrintParameters) As Integer

        Dim ret As Integer
        If pparams.UseMetamorphosis Then
            ret = ObjPr.Co370.CO_SetPreheating(CO_PREHEATING.CO_PREHEATING_ON)
        Else
            ret = ObjPr.Co370.CO_SetPreheating(CO_PREHEATING.CO_PREHEATING_OFF)
        End If
        If ret <> 0 Then Return ret

        If pparams.UseMetamorphosis Then
            frmWait.CheckTemperature()
        End If
        Me.Refresh()

        Return 0

    End Function

#End Region

End Class
