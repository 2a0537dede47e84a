' Drives a ticket and keycard coder-printer through the CO370 command object, implementing the
' printer driver base plus the firmware, monetic, read-permission, recycle and rental interfaces.
' Init must run first: it creates the GGlobal._bll connection, binds the INI file, loads Param and
' decides whether metamorphosis heating is used. Request operations such as Edit, Cancel and
' RentalWrite follow the same path: connect, reinitialise heating if GGlobal.bInitAfterError is
' set, check the coder status, feed a ticket with GetTicket by Request.PaperSource, then encode or
' read it. After that they draw fields with PrepareFields, print with EditFields, eject, publish
' the status with UpdateInProcess and disconnect. State shared between calls lives in GGlobal
' (connection, tray count, error flag) and in the Stack fields that remember which tray fed last.
Imports System.Threading
Imports System.IO
Imports GBasic
Imports GBasic.GGBasic
Imports GData
Imports GDevice
Imports GDevice.GDeclaration
Imports GKDLibCS
Imports GSDKeyD
Imports GSDKeyD.GKDEncode
Imports GSDKeyD.DevStatusAndInfo
Imports GSDControl
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' The constructor creates Param and calls Class_Initialize_Renamed, so Config, GGlobal.MMessage
''' and the tray fields exist before Init reads the INI file into them.
''' </summary>
Public Class GGSD360
    Inherits GDevice.GPrinterDriver
    Implements GDevice.IFirmwareUpdatable
    Implements GDevice.IPrinterMonetic
    Implements GDevice.IPrinterReadPermission
    Implements GDevice.IPrinterRecycle
    Implements GDevice.IPrinterRental

    ''' <summary>
    ''' Printer object stored by Init; GetParam, GetPortNb and GetPrinterPort split its Param text
    ''' at the first comma.
    ''' </summary>
    Private Pr As GDevice.GPrinter
    Dim mvarConfig As GBasic.GConfig
    Private mvarppm As Short

    ''' <summary>
    ''' Last tray used by each combined paper source: trays 1 and 2, 1 and 3, 2 and 3, or all three.
    ''' GetTicket tries the stored tray first and advances it with NextStack on failure. The value
    ''' persists across requests, so the next ticket starts from the tray that last fed.
    ''' Class_Initialize_Renamed starts them at 1, 1, 1 and 2.
    ''' </summary>
    Private Stack1_2 As Short
    Private Stack1_3 As Short
    Private Stack2_3 As Short
    Private Stack1_2_3 As Short

    ''' <summary>
    ''' Driver settings loaded from Config by InitParameters; read here for MinTemperature,
    ''' PreInsert, DeleteExpiredLevels and IsAutoRecycle.
    ''' </summary>
    Friend Param As GParam

    ' Contient les données du code à barres (chaine de 0 et de 1, obligatoire sur GSD360)
    Private BarcodeData As String
    ' Information à placer à coté du code à barres
    Private HumanReadableBC As String

    ''' <summary>
    ''' Set once in Init by CheckMetamorphosisInUse; when False, CheckTemperature always passes and
    ''' InitHeating sets preheating to 0.
    ''' </summary>
    Friend _IsMetamorphosisUsed As Boolean
#Region "GetPrintParameters"
    ''' <summary>
    ''' Resolves the print parameters (thermo-rewrite flag, metamorphosis flag, strobe times, erase
    ''' length) for the request's support, the 370TX coder family and the request's cash desk and
    ''' company. Cancel, Edit, Recycle and RentalWrite compute it once per call and pass it to the
    ''' erase and print helpers.
    ''' </summary>
    Private Function GetPrintParameters(request As GDevice.GRequest) As PrintParameters
        Return PrintParameters.GetFromSupportAndCoder(request.Support, CoderFamily.Coder370TX, New GCodeAndCompany(request.CashDeskCode.Value, request.CompanyCode.Value))
    End Function
#End Region
#Region "Properties"
    ''' <summary>
    ''' Fetched from GGlobal on every access; every CO_ command in this class goes through it.
    ''' </summary>
    Friend ReadOnly Property Co370 As GKDLibCS.CO370
        Get
            Return GGlobal.GetCo370()
        End Get
    End Property

    ''' <summary>
    ''' Scale applied to every position and size taken from fields or parameters before it reaches
    ''' the coder: 12 when GGlobal.IsPrinterTX, 8 otherwise. For example a field at XPos 10 with
    ''' Printer.dx 2 lands at (10 + 2) * 12 = 144 on a TX printer and at 96 on the other model.
    ''' </summary>
    Friend ReadOnly Property ppm As Short
        Get
            If GGlobal.IsPrinterTX Then
                Return 12
            Else
                Return 8
            End If
        End Get
    End Property
#End Region

#Region "Open et Close Port"

#Region "OpenPortUpdateRequest"
    ''' <summary>
    ''' Opens the connection and, on failure, also pushes the request, already marked
    ''' krPrinterNotOnLine, back to the in-process list so it can be resubmitted. Callers that
    ''' return at once on failure use this variant; ReadPermission uses the variant below and leaves
    ''' the request unpublished.
    ''' </summary>
    Private Function OpenPortUpdateRequest(Request As GDevice.GRequest) As Boolean
        If Not OpenPortNoUpdateRequest(Request) Then
            ' La requête est remise de la liste des requêtes en cours, 
            ' elle doit pouvoir être ressoumise directement car elle va changer de statut
            Request.UpdateInProcess()
            Return False
        End If
        Return True
    End Function
#End Region
#Region "OpenPortNoUpdateRequest"
    ''' <summary>
    ''' Turns any connection exception into a trace plus krPrinterNotOnLine; nothing else is
    ''' changed, so a failed call needs no Disconnect.
    ''' </summary>
    Private Function OpenPortNoUpdateRequest(Request As GDevice.GRequest) As Boolean
        Try
            GGlobal._bll.Connect()
        Catch ex As Exception
            GGlobal.Trace(GBasicCS.TraceLevel.Error, "Error OpenPort: " & ex.Message)
            Request.Status = ERequestStatus.krPrinterNotOnLine
            Return False
        End Try

        Return True
    End Function
#End Region

#End Region
#Region "Menus Pilotes"


#Region "Cancel"
    ''' <summary>
    ''' Undoes a request on its ticket. It feeds the ticket, then cancels either the keycard
    ''' encoding or the access-control permissions. For layouts it then erases a thermo-rewrite
    ''' ticket or reprints the fields without the access barcode, since PrepareFields gets BCFlag
    ''' False. Every failure jumps to LFin with the status left by the failing helper. Only a full
    ''' run sets krSuccess, or krUnsealedKeycard for the Up source, and marks all of Quantity as
    ''' done. Disconnect runs on every path after the port opened.
    ''' </summary>
    Public Overrides Function Cancel(Request As GDevice.GRequest) As GDevice.GDeclaration.ERequestStatus
        Dim rc As CO_ERROR
        Dim params As PrintParameters = GetPrintParameters(Request)

        If Not OpenPortUpdateRequest(Request) Then
            Return Request.Status
        End If

        ' A previous failure set bInitAfterError; ReInitParameters reruns heating setup and clears
        ' the flag before the coder is used again.
        If GGlobal.bInitAfterError Then
            ReInitParameters()
        End If
        If Not GetStatusInternal(Request) Then
            Request.LogMessage = "GSD360.Cancel (1) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
            Request.UpdateInProcess()
            ' Status failure happens before any ticket is fed, so the request is published and the
            ' connection closed without an eject.
            GGlobal._bll.Disconnect()
            Return Request.Status
        End If

        ' krPlainPaper is published to the in-process list before the ticket is fed, so the
        ' request reads as in progress during the cancel.
        Request.Status = ERequestStatus.krPlainPaper
        Request.LogMessage = "GSD360.Cancel (2) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
        Request.UpdateInProcess()
        ' Cancel feeds in Normal mode; Edit uses Optimized mode for its first feed of each copy.
        Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
        If Not GetTicket(Request) Then
            GoTo LFin
        End If

        Dim bResult As Boolean
        Select Case Request.PaperSource
            ' Encoded sources: ACCancelKeycard undoes the encoding, then the layout decides. A
            ' format without fields erases a thermo-rewrite ticket, a format with fields reprints
            ' them, and no format just ejects the ticket.
            Case 0, 2, 4, 9, 10,
             11, 20, 21, 22, 23
                bResult = ACCancelKeycard(GGlobal._bll, Request, Request.PaperSource = EPaperSource.krPaperSourceUp)

                If Not bResult Then
                    Co370.CO_ExitTicket()
                    GoTo LFin
                End If

                ' A format with no fields on a thermo-rewrite support is erased with bEject True,
                ' and no CO_ExitTicket follows on success. CheckTemperature runs first so the head
                ' meets Param.MinTemperature when metamorphosis is used. Other supports are simply
                ' ejected.
                If Not Request.PrintingFormatCode.Value = "" And Request.NumberOfField = 0 Then
                    If params.IsThermoRewrite Then
                        If Not CheckTemperature(Request) Then
                            Co370.CO_ExitTicket()
                            GoTo LFin
                        End If
                        ' Metamorphosis olié -> Il faut laisser un chemin de 2mm non vierge
                        rc = EraseTicketThermoRewrite(params, True)

                        ' On erase failure the coder error is copied into the request before the
                        ' ticket is ejected.
                        If rc <> CO_ERROR.CO_ERROR_None Then
                            UpdateRequestWithCoder370Error(Request, rc)
                            Co370.CO_ExitTicket()
                            GoTo LFin
                        End If
                    Else
                        Co370.CO_ExitTicket()
                    End If

                ElseIf Not Request.PrintingFormatCode.Value = "" And Request.NumberOfField > 0 Then
                    ' pour preparer BarcodeData et HumanReadableBC
                    PrepareFields(Request, False)

                    ' The reprint also needs the head temperature; EditFields is then called with
                    ' eraseTRW False, so the layer is printed without a prior erase.
                    If Not CheckTemperature(Request) Then
                        Co370.CO_ExitTicket()
                        GoTo LFin
                    End If

                    If Not EditFields(Request, params, False) Then
                        Co370.CO_ExitTicket()
                        GoTo LFin
                    End If
                Else
                    Co370.CO_ExitTicket()
                End If

            ' For the Up source only the keycard encoding is cancelled; GetTicket does nothing for
            ' Up and nothing is ejected.
            Case EPaperSource.krPaperSourceUp
                bResult = ACCancelKeycard(GGlobal._bll, Request, Request.PaperSource = EPaperSource.krPaperSourceUp)

                If Not bResult Then
                    GoTo LFin
                End If

            ' Paper sources cancel the access-control permissions recorded on the request instead
            ' of a keycard encoding, then reprint the fields the same way as the encoded branch.
            Case 1, 12, 13, 14, 15, 16, 17, 18, 19, 32
                If Not GAccessControl.CancelAllPermissionsInRequest(Request) Then
                    Co370.CO_ExitTicket()
                    GoTo LFin
                End If
                If Not Request.PrintingFormatCode.Value = "" And Request.NumberOfField > 0 Then
                    ' pour preparer BarcodeData et HumanReadableBC
                    PrepareFields(Request, False)
                    If Not CheckTemperature(Request) Then
                        Co370.CO_ExitTicket()
                        GoTo LFin
                    End If

                    If Not EditFields(Request, params, False) Then
                        Co370.CO_ExitTicket()
                        GoTo LFin
                    End If
                Else
                    Co370.CO_ExitTicket()
                End If
        End Select

        If Request.PaperSource = EPaperSource.krPaperSourceUp Then
            Request.Status = ERequestStatus.krUnsealedKeycard
        Else
            Request.Status = ERequestStatus.krSuccess
        End If

        ' NumberOfPrinted is set to Quantity only on a full run; failures reach LFin with the
        ' count unchanged.
        Request.NumberOfPrinted = Request.Quantity

LFin:
        Request.UpdateInProcess()

        GGlobal._bll.Disconnect()
        Return Request.Status
    End Function
#End Region
#Region "Config Get/Set"
    ''' <summary>
    ''' Given a new GConfig by Class_Initialize_Renamed; Init binds it to the INI file and
    ''' InitParameters loads Param from it.
    ''' </summary>
    Friend Property Config As GBasic.GConfig
        Set(value As GBasic.GConfig)
            mvarConfig = value
        End Set
        Get
            Return mvarConfig
        End Get
    End Property
#End Region
#Region "ConfigureAndTest"
    ''' <summary>
    ''' Opens the connection for the configuration dialog, which receives this driver through ObjPr.
    ''' When the dialog closes with OK, InitParameters reloads tray count, Param and heating, unless
    ''' the current process name starts with GUIDEVICE. A connection failure is shown in a message
    ''' box and returns False; otherwise True is returned whatever the dialog result.
    ''' </summary>
    Public Overrides Function ConfigureAndTest() As Boolean
        Try
            GGlobal._bll.Connect()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        End Try

        With New frmConfigureAndTest
            .ObjPr = Me
            .ShowDialog()
            If .DialogResult = System.Windows.Forms.DialogResult.OK Then
                If Not System.Diagnostics.Process.GetCurrentProcess().ProcessName.ToUpper().StartsWith("GUIDEVICE") Then
                    InitParameters()
                End If
            End If
        End With

        GGlobal._bll.Disconnect()
        Return True
    End Function
#End Region
#Region "Edit"
    ''' <summary>
    ''' True as soon as any ticket code on the request has a PermissionUPID. Edit reads this after
    ''' encoding to decide whether a later print failure still counts the copy.
    ''' </summary>
    Private Function IsCodingSucceeded(request As GDevice.GRequest) As Boolean

        For Each rTicketCode As GDevice.GRTicketCode In request.RTicketsCodes
            If Not String.IsNullOrEmpty(rTicketCode.PermissionUPID) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Passes at once without metamorphosis. Otherwise the head must read at least
    ''' Param.MinTemperature. If the first read fails or is too cold, InitHeating reheats and waits
    ''' through frmWait.CheckTemperature, and a second read decides. For example, with
    ''' MinTemperature 40, a first read of 35 triggers reheating; a second read of 42 passes, while
    ''' 38 sets krHeadOverHeat and returns False.
    ''' </summary>
    Private Function CheckTemperature(request As GDevice.GRequest) As Boolean
        If Not Me._IsMetamorphosisUsed Then
            Return True
        End If
        Dim temp As Integer
        Dim volt As Integer
        Dim rc As CO_ERROR

        rc = Co370.CO_ReadHeadTemperature(temp, volt)
        If rc = CO_ERROR.CO_ERROR_None And temp >= Param.MinTemperature Then
            Return True
        End If

        InitHeating()

        rc = Co370.CO_ReadHeadTemperature(temp, volt)
        If rc <> CO_ERROR.CO_ERROR_None Or temp < Param.MinTemperature Then
            request.Status = ERequestStatus.krHeadOverHeat
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Prints Request.Quantity copies, resuming after NumberOfPrinted: Quantity 5 with
    ''' NumberOfPrinted 2 prints copies 3 to 5. Each copy checks heat, feeds a ticket, encodes or
    ''' fills fields and prints. NumberOfPrinted advances after each copy, so a failure leaves the
    ''' count of finished copies for resubmission. StringToPrint is always returned empty. Failures
    ''' go to EdError, which ejects a non-Up ticket and sets bInitAfterError so the next call
    ''' reinitialises heating.
    ''' </summary>
    Public Overrides Function Edit(Request As GDevice.GRequest, ByRef StringToPrint As String) As GDevice.GDeclaration.ERequestStatus
        Dim RequestNb As Integer
        Dim params As PrintParameters = GetPrintParameters(Request)
        Dim time As Integer
        time = GGlobal.GetTickCount()

        If Not OpenPortUpdateRequest(Request) Then
            Return Request.Status
        End If

        If GGlobal.bInitAfterError Then
            ReInitParameters()
        End If
        StringToPrint = ""
        Dim bCodingSucceeded As Boolean

        If Not GetStatusInternal(Request) Then
            Request.LogMessage = "GSD360.Edit (1) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
            Request.UpdateInProcess()
            GGlobal._bll.Disconnect()
            Return Request.Status
        End If
        Request.Status = ERequestStatus.krPlainPaper
        Request.LogMessage = "GSD360.Edit (2) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
        Request.UpdateInProcess()

        For RequestNb = Request.NumberOfPrinted + 1 To Request.Quantity
            bCodingSucceeded = False

            ' A cold head stops the batch with krHeadOverHeat through EdError.
            If Not CheckTemperature(Request) Then
                GoTo EdError
            End If
            ' Optimized mode applies to the first feed of every copy; the retry feeds below switch
            ' to Normal.
            Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Optimized)

            If Not GetTicket(Request) Then GoTo EdError

            Select Case Request.PaperSource
                ' Paper sources: PrepareFields with BCFlag True draws the access-control barcode
                ' and the fields before the ticket is checked, then UPID fields are added and the
                ' layer printed.
                Case 1, 12, 13, 14, 15, 16, 17, 18, 19, 32

                    ' Mettre à jour les validités sur le titre: perso, contremarque, period
                    If Not PrepareFields(Request, True) Then
                        GoTo EdError
                    End If

                    ' For the combined-tray sources 15, 17, 18 and 19, a ticket that is not in
                    ' place is fed again in Normal mode instead of failing; the other paper
                    ' sources fail here.
                    If Not IsTicketReady(Request) Then
                        If Not (Request.PaperSource = 15 _
                                Or Request.PaperSource = 17 _
                                Or Request.PaperSource = 18 _
                                Or Request.PaperSource = 19) Then
                            GoTo EdError
                        End If
                        ' The retry feed uses Normal mode, unlike the optimized first feed.
                        Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
                        If Not GetTicket(Request) Then GoTo EdError
                    End If
                    If IsFormatHasUpid(Request) Then
                        PrepareUpidField(Request)
                    End If

                    If Not EditFields(Request, params, False) Then
                        GoTo EdError
                    End If

                ' Encoded sources: the ticket is positioned, encoded with ACEncodeKeycard unless
                ' the request is a specimen, and printed, except for the Up source, which is only
                ' encoded.
                Case 0, 2, 4, EPaperSource.krPaperSourceUp, 9, 10, 11, 20, 21, 22, 23
                    Dim withUpid As Boolean
                    Dim withSerialNumber As Boolean
                    Dim isTicketPositionnerErrorInTicketOptimized As Boolean
                    Dim moveTicketToPrintIn7 As Boolean

                    ' Layouts with serial-number fields are drawn only after ACEncodeKeycard has
                    ' run, because PrepareFields builds those fields from Request.SerialNumber.
                    ' Layouts without them are drawn before the ticket is positioned.
                    withSerialNumber = IsFormatHasSerialNumber(Request)
                    withUpid = IsFormatHasUpid(Request)
                    isTicketPositionnerErrorInTicketOptimized = False

                    ' Préparer les champs que l'on peut préparer avant l'insertion de la cartoucher
                    If Not withSerialNumber And Request.PaperSource <> EPaperSource.krPaperSourceUp Then
                        PrepareFields(Request, False)
                    End If

                    ' Positionnement du ticket dans le ZPA
                    If Not IsTicketReady(Request) Then
                        Select Case Request.PaperSource
                            ' Sources 20 to 23 get one more feed in Normal mode when the first
                            ' position check fails; other encoded sources go to EdError.
                            Case 20, 21, 22, 23
                                ' Le ticket peut être deja positionné (Ouverture du module avec une cartoucher insérée)
                                Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
                                If Not GetTicket(Request) Then GoTo EdError
                            Case Else
                                GoTo EdError
                        End Select
                    End If

                    isTicketPositionnerErrorInTicketOptimized = True

                    ' moveTicketToPrintIn7 starts from the auto-recycle setting for this source.
                    ' It is forced True when encoding reports EraseTRWNeeded on a thermo-rewrite
                    ' support. EditFields then erases, or with metamorphosis draws the erase band,
                    ' before printing.
                    moveTicketToPrintIn7 = Param.IsAutoRecycle(Request.PaperSource)
                    ' Specimen requests skip encoding, so IsCodingSucceeded below sees only the
                    ' ticket codes the request already carries.
                    If Not Request.IsSpecimen Then
                        Dim encodeResponse As EncodeKeycardResponseView
                        encodeResponse = ACEncodeKeycard(GGlobal._bll, Request, moveTicketToPrintIn7, Param.DeleteExpiredLevels, Request.PaperSource = EPaperSource.krPaperSourceUp, False)
                        If encodeResponse.EraseTRWNeeded And params.IsThermoRewrite Then
                            moveTicketToPrintIn7 = True
                        End If

                        If Not encodeResponse.Result Then
                            GoTo EdError
                        End If
                        ' PersoClient is written only after a successful encoding and only when
                        ' the request carries one.
                        If Request.PersoClient IsNot Nothing Then
                            WritePersoClient(GGlobal._bll, Request, Request.PaperSource = EPaperSource.krPaperSourceUp)
                        End If
                    End If

                    ' GetCoder has been launched
                    bCodingSucceeded = IsCodingSucceeded(Request)


                    ' Re Preparer les champs
                    If withSerialNumber And Request.PaperSource <> EPaperSource.krPaperSourceUp Then
                        PrepareFields(Request, False)
                    End If

                    ' UPID fields are drawn after encoding so PrepareUpidField can take
                    ' PermissionSerialNumber from the ticket codes.
                    If withUpid Then
                        PrepareUpidField(Request)
                    End If

                    If Request.PaperSource <> EPaperSource.krPaperSourceUp Then

                        ' A print failure after encoding produced a PermissionUPID does not fail
                        ' the copy. The ticket is ejected, bInitAfterError is set and the loop
                        ' goes on to count the copy. Without a UPID the failure goes to EdError.
                        If Not EditFields(Request, params, moveTicketToPrintIn7) Then
                            If Not bCodingSucceeded Then
                                GoTo EdError
                            End If
                            ' Il y a eu des erreurs pendant l'impression
                            GGlobal.bInitAfterError = True
                            Dim crExit As Integer = Co370.CO_ExitTicket()
                            GGlobal.Trace(GBasicCS.TraceLevel.Error, "Edit Error: Coding succeeded / Print error - status={0} crExit={1}", Request.Status, crExit)
                        End If
                    End If

                Case Else
                    ' Sources outside both lists stop the batch with krPaperSourceError.
                    Request.Status = ERequestStatus.krPaperSourceError
                    GoTo EdError
            End Select
            Request.NumberOfPrinted = RequestNb

        Next RequestNb

        Request.NumberOfPrinted = Request.Quantity

        ' External keycards end as krKeycardPresented, all other requests as krSuccess.
        If Request.IsKeycardExternal Then
            Request.Status = ERequestStatus.krKeycardPresented
        Else
            Request.Status = ERequestStatus.krSuccess
        End If

        GGlobal._bll.Disconnect()
        Request.UpdateInProcess()
        Return Request.Status

EdError:
        ' The Up source has nothing in the coder, so only other sources are ejected.
        If Request.PaperSource <> EPaperSource.krPaperSourceUp Then
            Co370.CO_ExitTicket()
        End If

        GGlobal.bInitAfterError = True
        GGlobal._bll.Disconnect()
        Request.UpdateInProcess()
        Return Request.Status
    End Function
#End Region
#Region "EditBarCodeField"
    ''' <summary>
    ''' Draws one barcode from Field.Info; empty Info draws nothing, not even the readable text.
    ''' Writing directions 1 and 4 rotate 270, and 0, 2 and 3 rotate 90. Position and bar height are
    ''' scaled by ppm, so YDim 8 gives a height of 96 on a TX printer.
    ''' </summary>
    Private Sub EditBarCodeField(Field As GRField, HumanReadableBC As String, alwaysPrintHumanReadable As Boolean)
        If String.IsNullOrEmpty(Field.Info) Then
            Exit Sub
        End If

        Dim dir As GKDLibCS.CO_ROTATE
        Dim XConvert As Short
        Dim YConvert As Short

        Select Case Field.WritingDirection
            Case 1
                dir = CO_ROTATE.CO_ROTATE_ROTATE270
            Case 2
                dir = CO_ROTATE.CO_ROTATE_ROTATE90
            Case 4
                dir = CO_ROTATE.CO_ROTATE_ROTATE270
            Case 3
                dir = CO_ROTATE.CO_ROTATE_ROTATE90
            Case 0
                dir = CO_ROTATE.CO_ROTATE_ROTATE90
        End Select

        ' The readable text is added when forced or when bit 0 of Style is set: Style 1 or 3
        ' prints it, Style 2 does not.
        If alwaysPrintHumanReadable Or (Field.Style And 1) = 1 Then
            EditReadableBC(HumanReadableBC, Field.XPos, Field.YPos, Field.WritingDirection)
        End If

        XConvert = (Field.XPos + Printer.dx) * ppm
        YConvert = (Field.YPos + Printer.dy) * ppm

        'DrawBarcode
        Co370.CO_DrawBarcode(XConvert, YConvert, dir, Field.YDim * ppm, Field.Info)
    End Sub
#End Region
#Region "ApplyStrobe"
    ''' <summary>
    ''' Chooses the strobe for the next coder action. Erasing uses EraseTRW with EraseTime. Printing
    ''' with metamorphosis sets Heating with HeatingTime and then Writing with FastEraseTime; the
    ''' second call is skipped when the first fails. Plain printing uses Normal with HeatingTime.
    ''' </summary>
    Friend Function ApplyStrobe(pparams As PrintParameters, bErase As Boolean) As CO_ERROR
        If bErase Then
            Return Co370.CO_SetStrobe(CO_STROBE_MODE.CO_STROBE_MODE_EraseTRW, pparams.EraseTime)
        Else
            If pparams.UseMetamorphosis Then
                Dim rc As CO_ERROR

                rc = Co370.CO_SetStrobe(CO_STROBE_MODE.CO_STROBE_MODE_Heating, pparams.HeatingTime)
                If rc <> CO_ERROR.CO_ERROR_None Then
                    Return rc
                End If

                Return Co370.CO_SetStrobe(CO_STROBE_MODE.CO_STROBE_MODE_Writing, pparams.FastEraseTime)
            Else
                Return Co370.CO_SetStrobe(CO_STROBE_MODE.CO_STROBE_MODE_Normal, pparams.HeatingTime)
            End If
        End If
    End Function
#End Region
#Region "Editfiels"
    ''' <summary>
    ''' Prints the prepared layer, optionally erasing the ticket first; any coder error is copied
    ''' into RE and returns False.
    ''' </summary>
    Private Function EditFields(RE As GDevice.GRequest, pparams As PrintParameters, eraseTRW As Boolean) As Boolean

        Dim rc As CO_ERROR

        ' The erase runs before printing. Without metamorphosis, EraseTicketThermoRewrite runs
        ' with bEject False so the ticket stays for the print. With metamorphosis, CO_DrawPoint is
        ' sent with EraseLength * ppm and a second argument fixed per printer type.
        If eraseTRW And pparams.IsThermoRewrite Then
            If Not pparams.UseMetamorphosis Then
                rc = EraseTicketThermoRewrite(pparams, False)
            Else
                If GGlobal.IsPrinterTX Then
                    rc = Co370.CO_DrawPoint(pparams.EraseLength * ppm, 639)
                Else
                    rc = Co370.CO_DrawPoint(pparams.EraseLength * ppm, 383)
                End If
            End If
            If rc <> CO_ERROR.CO_ERROR_None Then
                UpdateRequestWithCoder370Error(RE, rc)
                Return False
            End If
        End If

        ' Auto-retract printing is used only when Param.PreInsert is on, the request is not the
        ' end of a batch and the source is neither 4 nor 16. For example PreInsert on, EndBatch
        ' False and source 1 give True; the same with source 4 gives False.
        Dim bPreinsert As Boolean = Param.PreInsert And Not RE.EndBatch And Not (RE.PaperSource = 4 Or RE.PaperSource = 16)
        rc = PrintTicket(pparams, bPreinsert)
        If rc <> CO_ERROR.CO_ERROR_None Then
            UpdateRequestWithCoder370Error(RE, rc)
            Return False
        End If

        Return True
    End Function
#End Region
#Region "EditPictureField"
    ''' <summary>
    ''' Prints a photo named by Field.Info from the PRINT\PHOTO folder under GLocalPath, adding .JPG
    ''' when the name has no dot. The picture is converted to a BMP in the temp directory, loaded,
    ''' drawn at the scaled position and the temp file deleted. Conversion failure is traced and
    ''' stops the field; drawing errors are traced.
    ''' </summary>
    Private Sub EditPictureField(Field As GRField)
        Dim XConvert As Integer
        Dim YConvert As Integer
        Dim sFilename As String
        Dim sConvertedFileName As String
        Dim width As Integer, height As Integer

        sFilename = Field.Info
        ' Si le nom du fichier champ n'a pas d'extension .ext
        If InStr(sFilename, ".") = 0 Then
            sFilename = sFilename & ".JPG"
        End If
        sFilename = GBasicGBGlobal_definst.GB.GLocalPath & "\PRINT\PHOTO\" & sFilename

        ' Both XDim and YDim must be non-zero to use the field's own size, so 20 x 30 becomes 240
        ' x 360 on a TX printer. Otherwise the printer type's picture size is used unscaled.
        If Not Field.XDim = 0 And Not Field.YDim = 0 Then
            width = Field.XDim * ppm
            height = Field.YDim * ppm
        Else
            width = Printer.PrinterType.PictureWidth
            height = Printer.PrinterType.PictureHeight
        End If

        ' A missing source file prints nothing and writes no trace.
        If Dir(sFilename) <> "" Then
            sConvertedFileName = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.FSystem.GetTempDir(), Field.Info & ".BMP")

            If Not ConvertPicture(sFilename, sConvertedFileName, GBasic.GDeclaration.EPictureFormat.GBasic_BMPBinary, width, height, Field.WritingDirection) Then
                GGlobal.Trace(GBasicCS.TraceLevel.Error, "Error ConvertPicture <{0}> to {1} : {2}", sFilename, sConvertedFileName, GBasicGBGlobal_definst.GB.Error.ToString)
                Exit Sub
            End If

            Try
                Dim bmp As Bitmap = GBasicCS.Tool.BitmapFromFile(sConvertedFileName)

                XConvert = (Field.XPos + Printer.dx) * ppm
                YConvert = (Field.YPos + Printer.dy) * ppm

                Co370.PrintPicture(XConvert, YConvert, bmp)

            Catch ex As Exception
                GGlobal.Trace(GBasicCS.TraceLevel.Error, "Error printing image <" & sConvertedFileName & "> : " & ex.ToString())
            End Try

            ' Destruction du fichier BMP de conversion de l'image
            Try
                ' Delete errors are swallowed; the field is finished either way.
                System.IO.File.Delete(sConvertedFileName)
            Catch ex As Exception

            End Try
        End If
    End Sub
#End Region
#Region "EditTextField"
    ''' <summary>
    ''' A lone '#' becomes one space, so the field is drawn blank instead of being dropped by the
    ''' empty check below. Text is placed at Field.Location shifted by Printer.dx and dy. DrawTextMM
    ''' is used when NewFontsCodingUnit is set and DrawTextOld otherwise; drawing exceptions are
    ''' swallowed.
    ''' </summary>
    Private Sub EditTextField(ByRef Field As GDevice.GRField)

        If Field.Info = "#" Then
            Field.Info = " "
        End If

        If Field.Info = "" Then
            Exit Sub
        End If

        Try
            If GDataGDGlobal_definst.GD.GDConfig.NewFontsCodingUnit.Value Then
                Co370.DrawTextMM(Field.Info, Field.Location + New SizeF(Printer.dx, Printer.dy), Field.MakePrintTextParam)
            Else
                Co370.DrawTextOld(Field.Info, Field.Location + New SizeF(Printer.dx, Printer.dy), Field.MakePrintTextParam)
            End If
        Catch ex As Exception

        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Up and source 0 have nothing in the coder to eject, and every other source gets
    ''' CO_ExitTicket. Once the port opened, the result is always krSuccess and True.
    ''' </summary>
    Public Function EjectCard(Request As GDevice.GRequest) As Boolean Implements GDevice.IPrinterReadPermission.EjectCard
        If Not OpenPortUpdateRequest(Request) Then Return False
        If GGlobal.bInitAfterError Then
            ReInitParameters()
        End If
        Select Case Request.PaperSource
            Case EPaperSource.krPaperSourceUp, 0
                ' Rien à faire pour la sortie d'une Cartoucher
            Case Else
                Co370.CO_ExitTicket()
        End Select

        GGlobal._bll.Disconnect()

        Request.Status = ERequestStatus.krSuccess
        Request.UpdateInProcess()
        Return True
    End Function
#Region "GetParam"
    ''' <summary>
    ''' Returns the text after the first comma of Pr.Param, so 'A,B,C' gives 'B,C'. With no comma
    ''' InStr returns 0 and the whole text comes back.
    ''' </summary>
    Private Function GetParam() As String
        Dim Position As Integer
        Position = InStr(Pr.Param, ",")

        GetParam = Mid(Pr.Param, Position + 1)
    End Function
#End Region
#Region "GetPortNb"
    ''' <summary>
    ''' Converts the text before the first comma of Pr.Param to Short, so '5,xyz' gives 5.
    ''' </summary>
    Private Function GetPortNb() As Short
        Dim Position As Integer
        Position = InStr(Pr.Param, ",")

        GetPortNb = CShort(Left(Pr.Param, Position - 1))
    End Function
#End Region

    ''' <summary>
    ''' Takes the text before the first comma of Pr.Param, skips its first three characters and maps
    ''' the remaining number n to KDLibPort 301 + n - 1. Three characters followed by 4 give 304.
    ''' Init passes the result to the BLLKDLib constructor.
    ''' </summary>
    Private Function GetPrinterPort() As KDLibPort
        Dim Position As Integer
        Dim printerPortAsString As String
        Dim portNumber As Integer
        Dim coderPort As Integer

        Position = InStr(Pr.Param, ",")

        printerPortAsString = Left(Pr.Param, Position - 1)

        portNumber = CInt(Mid(printerPortAsString, 4))
        coderPort = 301 + portNumber - 1

        Return CType(coderPort, KDLibPort)
    End Function


#Region "GetSerialNumber"
    ''' <summary>
    ''' Calls ReadPersoClient on encoded sources after a Normal-mode feed and a position check;
    ''' other sources leave SerialNumber empty. The result is whether SerialNumber ends non-empty.
    ''' LErr and LFin share one exit. On any failure the ticket is still ejected (except Up), the
    ''' request published and the connection closed. Status then keeps the failure set by the helper
    ''' instead of krSuccess.
    ''' </summary>
    Public Function GetSerialNumber(Request As GDevice.GRequest) As Boolean Implements GDevice.IPrinterReadPermission.GetSerialNumber
        ' Les données sont sur la piste magnétique.

        Request.SerialNumber.Value = ""

        If Not OpenPortUpdateRequest(Request) Then Return False

        If Not GetStatusInternal(Request) Then
            GoTo LErr
        End If

        Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
        If Not GetTicket(Request) Then
            GoTo LErr
        End If

        Select Case Request.PaperSource
            Case 0, 2, 4, EPaperSource.krPaperSourceUp, 9, 10, 11,
                20, 21, 22, 23
                If Not IsTicketReady(Request) Then
                    GoTo LErr
                End If
                If Not ReadPersoClient(GGlobal._bll, Request, Request.PaperSource = EPaperSource.krPaperSourceUp) Then
                    GoTo LErr
                End If
            Case Else
                Request.SerialNumber.Value = ""
        End Select

        Request.Status = ERequestStatus.krSuccess
        Request.NumberOfPrinted = Request.Quantity
        GoTo LFin

LErr:

LFin:
        If Request.PaperSource <> EPaperSource.krPaperSourceUp Then
            Co370.CO_ExitTicket()
        End If

        GGlobal._bll.Disconnect()
        Request.UpdateInProcess()
        Return Request.SerialNumber.Value <> ""
    End Function
#End Region

    ''' <summary>
    ''' Standalone status query with its own connect and disconnect. The coder error is mapped to a
    ''' request status through DevStatusAndInfo.Code, and a failed connection gives
    ''' krPrinterNotOnLine.
    ''' </summary>
    Public Overrides Function GetStatus() As ERequestStatus
        Dim rc As CO_ERROR
        Dim devStatus As DevStatusAndInfo

        Try
            GGlobal._bll.Connect()
        Catch ex As Exception
            Return ERequestStatus.krPrinterNotOnLine
        End Try

        rc = Co370.CO_GetErrorStatus()
        devStatus = New DevStatusAndInfo(rc)
        GGlobal._bll.Disconnect()
        Return devStatus.Code
    End Function

    ''' <summary>
    ''' For callers that already hold the connection. A coder error sets bInitAfterError, is copied
    ''' into the request through UpdateRequestWithCoder370Error and returns False.
    ''' </summary>
    Private Function GetStatusInternal(request As GRequest) As Boolean
        Dim rc As CO_ERROR

        rc = Co370.CO_GetErrorStatus()
        If rc = CO_ERROR.CO_ERROR_None Then
            Return True
        End If
        GGlobal.bInitAfterError = True

        UpdateRequestWithCoder370Error(request, rc)

        Return False

    End Function
    '*********************************************************************
    '** Fonction	: GetTicket
    '** Objet		: Positionnement du ticket
    '**
    '*********************************************************************
    Private Function GetTicket(request As GDevice.GRequest) As Boolean
        ' Sources map to entries: 4 and 16 feed from the front, and 1, 2 and 32 from the rear.
        ' Sources 9 to 14 use one fixed tray, 15 to 23 a pair or all three trays, and Up sends
        ' nothing. Tray sources fall back to the rear entry unless GGlobal.NBTrays is 3.
        Dim PaperSource As EPaperSource
        Dim rc As CO_ERROR
        Dim coderSource As CoderSourceEnum
        PaperSource = request.PaperSource
        Dim isTicketPositionnerInError As Boolean
        Dim ticketPosInError As Boolean

        ' The position poll runs for every source but Up. When its first flag is set, which
        ' IsTicketReadyToPrint also requires for a ready ticket, no feed or tray command is sent.
        ' rc then stays None and GetTicket reports success without moving anything.
        If PaperSource <> EPaperSource.krPaperSourceUp Then

            Co370.CO_PollTicketPosition(isTicketPositionnerInError, ticketPosInError)
        End If

        rc = CO_ERROR.CO_ERROR_None
        Select Case PaperSource
            Case 4, 16
                coderSource = CoderSourceEnum.Front
                If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Front)
            Case 1, 2, 32
                coderSource = CoderSourceEnum.Rear
                If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Rear)
            Case 9, 12
                If GGlobal.NBTrays = 3 Then
                    If Not isTicketPositionnerInError Then rc = Co370.CO_SelectTray(1, True)
                    coderSource = CoderSourceEnum.Stack1
                Else
                    If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Rear)
                    coderSource = CoderSourceEnum.Rear
                End If
            Case 10, 13
                If GGlobal.NBTrays = 3 Then
                    If Not isTicketPositionnerInError Then rc = Co370.CO_SelectTray(2, True)
                    coderSource = CoderSourceEnum.Stack2
                Else
                    If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Rear)
                    coderSource = CoderSourceEnum.Rear
                End If
            Case 11, 14
                If GGlobal.NBTrays = 3 Then
                    If Not isTicketPositionnerInError Then rc = Co370.CO_SelectTray(3, True)
                    coderSource = CoderSourceEnum.Stack3
                Else
                    If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Rear)
                    coderSource = CoderSourceEnum.Rear
                End If
            Case EPaperSource.krPaperSourceUp 'UP
                coderSource = CoderSourceEnum.Up
                rc = CO_ERROR.CO_ERROR_None

            ' Tray pair 1/2: the remembered tray is tried first. If it fails, NextStack switches
            ' Stack1_2 to the other tray and one retry follows. Stack1_2 keeps the new value for
            ' later tickets. With Stack1_2 = 1 and tray 1 failing, tray 2 is selected and Stack1_2
            ' stays 2. The pairs below follow the same pattern.
            Case 15, 20
                If GGlobal.NBTrays = 3 Then
                    If Not isTicketPositionnerInError Then
                        rc = Co370.CO_SelectTray(Stack1_2, True)
                        If rc <> CO_ERROR.CO_ERROR_None Then
                            Stack1_2 = NextStack(PaperSource, Stack1_2)
                            rc = Co370.CO_SelectTray(Stack1_2, True)
                        End If
                    End If
                    If Stack1_2 = 1 Then
                        coderSource = CoderSourceEnum.Stack1
                    Else
                        coderSource = CoderSourceEnum.Stack2
                    End If
                Else
                    If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Rear)
                    coderSource = CoderSourceEnum.Rear
                End If

            Case 17, 21
                If GGlobal.NBTrays = 3 Then
                    If Not isTicketPositionnerInError Then
                        rc = Co370.CO_SelectTray(Stack1_3, True)
                        If rc <> CO_ERROR.CO_ERROR_None Then
                            Stack1_3 = NextStack(PaperSource, Stack1_3)
                            rc = Co370.CO_SelectTray(Stack1_3, True)
                        End If
                    End If
                    If Stack1_3 = 1 Then
                        coderSource = CoderSourceEnum.Stack1
                    Else
                        coderSource = CoderSourceEnum.Stack3
                    End If
                Else
                    If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Rear)
                    coderSource = CoderSourceEnum.Rear
                End If

            Case 18, 22
                If GGlobal.NBTrays = 3 Then
                    If Not isTicketPositionnerInError Then
                        rc = Co370.CO_SelectTray(Stack2_3, True)
                        If rc <> CO_ERROR.CO_ERROR_None Then
                            Stack2_3 = NextStack(PaperSource, Stack2_3)
                            rc = Co370.CO_SelectTray(Stack2_3, True)
                        End If
                    End If
                    If Stack2_3 = 2 Then
                        coderSource = CoderSourceEnum.Stack2
                    Else
                        coderSource = CoderSourceEnum.Stack3
                    End If
                Else
                    If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Rear)
                    coderSource = CoderSourceEnum.Rear
                End If

            ' All three trays allow up to three attempts, advancing 1, 2, 3, 1 with NextStack.
            ' Starting at 2 with trays 2 and 3 failing ends on tray 1.
            Case 19, 23
                If GGlobal.NBTrays = 3 Then
                    If Not isTicketPositionnerInError Then
                        rc = Co370.CO_SelectTray(Stack1_2_3, True)
                        If rc <> CO_ERROR.CO_ERROR_None Then
                            Stack1_2_3 = NextStack(PaperSource, Stack1_2_3)
                            rc = Co370.CO_SelectTray(Stack1_2_3, True)
                            If rc <> CO_ERROR.CO_ERROR_None Then
                                Stack1_2_3 = NextStack(PaperSource, Stack1_2_3)
                                rc = Co370.CO_SelectTray(Stack1_2_3, True)
                            End If
                        End If
                    End If
                    If Stack1_2_3 = 1 Then
                        coderSource = CoderSourceEnum.Stack1
                    ElseIf Stack1_2_3 = 2 Then
                        coderSource = CoderSourceEnum.Stack2
                    Else
                        coderSource = CoderSourceEnum.Stack3
                    End If
                Else
                    If Not isTicketPositionnerInError Then rc = Co370.CO_GetTicket(CO_ENTRYSOURCE.CO_ENTRYSOURCE_Rear)
                    coderSource = CoderSourceEnum.Rear
                End If

            ' An unknown source yields CO_ERROR_PaperSource, which UpdateRequestWithCoder370Error
            ' writes into the request like any coder error.
            Case Else
                rc = CO_ERROR.CO_ERROR_PaperSource
        End Select

        If rc = CO_ERROR.CO_ERROR_None Then
            Return True
        End If

        UpdateRequestWithCoder370Error(request, rc)
        Return False
    End Function

    ''' <summary>
    ''' Decides whether any support configured for this printer uses metamorphosis, which then
    ''' drives preheating and temperature checks for the whole session.
    ''' </summary>
    Private Function CheckMetamorphosisInUse() As Boolean
        Dim supports As GPrintSupport()
        Dim cashDesk As New GCashDesk
        Dim codeAndCompany As New GCodeAndCompany
        Dim lockKey As New GBString
        supports = GPrintSupport.FindAllSupportsForPrinter(Me.Printer, SupportTypeEnum.CardSupport)
        ' The cash desk found through the lock key supplies the code and company for the parameter
        ' lookup. If either lookup fails, codeAndCompany keeps its defaults.
        If GBasicGBGlobal_definst.GB.LockKey(lockKey) Then
            If GDataGDGlobal_definst.GD.FindCashDeskWithLockKey(GDataGDGlobal_definst.GD.CompanyCode, lockKey, cashDesk) Then
                codeAndCompany.Code = cashDesk.Code.Value
                codeAndCompany.CompanyCode = cashDesk.CompanyCode.Value
            End If
        End If
        ' Card supports are scanned before paper supports; the first support whose parameters use
        ' metamorphosis ends the search with True.
        For Each support As GPrintSupport In supports
            Dim params As PrintParameters = PrintParameters.GetFromSupportAndCoder(New GCodeAndCompany(support.Support.Code.Value, support.Support.CompanyCode.Value), CoderFamily.Coder370TX, codeAndCompany)
            If params.UseMetamorphosis Then
                Return True
            End If
        Next

        supports = GPrintSupport.FindAllSupportsForPrinter(Me.Printer, SupportTypeEnum.PaperSupport)
        For Each support As GPrintSupport In supports
            Dim params As PrintParameters = PrintParameters.GetFromSupportAndCoder(New GCodeAndCompany(support.Support.Code.Value, support.Support.CompanyCode.Value), CoderFamily.Coder370TX, codeAndCompany)
            If params.UseMetamorphosis Then
                Return True
            End If
        Next
        Return False
    End Function

    '*********************************************************************
    '** Fonction	: Init
    '** Objet		: Initialisation du driver et affectation des données dans l'objet driver
    '**
    '*********************************************************************
    Public Overrides Function Init(bBatchMode As Boolean, ByRef errorMsg As String) As Boolean
        ' Printer type code 10 sets the TX flag, which selects ppm 12 and the TX argument for the
        ' erase point in EditFields.
        GGlobal._IsPrinterTX = Printer.PrinterType.Code = 10

        Dim rc As CO_ERROR
        Dim sMsgFile As String = ""
        Dim sGSDConfigFile As String = ""

        Dim cdPath As New GDirectory
        Dim cdfile As New GBasicFile
        Dim cdSourceFile As New GBasicFile

        Pr = Printer

        ' The global modules initialise one after another; any failure returns False before the
        ' coder connection exists.
        If Not GBasicGBGlobal_definst.GB.Init() Then Return False

        If Not GDeviceGDevGlobal_definst.GDev.Init() Then Return False

        If Not GDataGDGlobal_definst.GD.Init() Then Return False

        If Not GUIGUIGlobal_definst.GU.Init() Then Return False

        If Not GSDControlGSDGlobal_definst.GGSDC.Init() Then Return False

        If Not GSDKeyDGSDKDGlobal_definst.GSDKD.Init() Then Return False

        ' Decided before connecting, so InitParameters below already knows whether to preheat.
        Me._IsMetamorphosisUsed = CheckMetamorphosisInUse()

        '--------------------------------------------
        'Recuperer le fichier ini du module de codage
        '--------------------------------------------
        If (GBasicGBGlobal_definst.GB.ActiveSeasonCode <> "") Then
            ' With an active season, the INI lives in LocalIni\<season> under GLocalPath. If it is
            ' missing, it is copied with overwrite from LocalIni, or failing that from
            ' ModelLocalIni under G7Path. Without a season, LocalIni\GSD360.ini is used directly.
            cdPath.Root = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "LocalIni")
            cdPath.Root = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(cdPath.Root, GBasicGBGlobal_definst.GB.ActiveSeasonCode)
            If Not cdPath.IsAccessible Then
                cdPath.Create()
            End If

            'Verifier si le GSD360.ini de la saison existe dans GLocal/LocalIni/YYXX
            cdfile.Path = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(cdPath.Root, "GSD360.ini")

            If Not cdfile.IsAccessible Then
                'Recupere le GSD360.ini de Glocal/LocalIni et le copie dans GLocal/LocalIni/saison
                'S'il a ete cree par l'installation
                cdSourceFile.Path = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "LocalIni")
                cdSourceFile.Path = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(cdSourceFile.Path, "GSD360.ini")
                If Not cdSourceFile.IsAccessible Then
                    'Recupere le GSD360.ini de G7/ModelLocalIni s'il n'a pas ete cree 
                    'par l'installation
                    cdSourceFile.Path = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.G7Path, "ModelLocalIni")
                    cdSourceFile.Path = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(cdSourceFile.Path, "GSD360.ini")
                End If
                'Copie le fichier
                cdSourceFile.Copy(cdfile.Path, True)
            End If
            sGSDConfigFile = cdfile.Path
        Else
            sGSDConfigFile = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "LocalIni\GSD360.ini")
        End If

        Config.Init(sGSDConfigFile)

        ' Initialisation du fichier de messages
        Config.ReadString("Database", "Message", "Message\GMGSD360.mdb", sMsgFile)

        'Initialiser les variables globales du pilote
        If Not GGlobal.MMessage.Init(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.G7Path, sMsgFile)) Then
            GBasicGBGlobal_definst.GB.ErrorInitMessage(MessageForInit(EInitMessages.gbLoadConfig) & " GSD360", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return False
        End If

        ' The coder connection object is created here and kept in GGlobal._bll; every other method
        ' assumes Init has run.
        GGlobal._bll = New BLLKDLib(GetPrinterPort, 0)

        Try
            GGlobal._bll.Connect()
        Catch ex As Exception
            errorMsg = GGlobal.MMessage.FindMessage(4, 3) & " " & ex.Message
            Return False
        End Try


        ' From here on each failure disconnects before returning False. errorMsg is the message
        ' found for (4, 3) followed by the coder error or exception text.
        rc = Co370.CO_CheckStatusAfterInit()
        If rc <> CO_ERROR.CO_ERROR_None Then
            GGlobal._bll.Disconnect()
            errorMsg = GGlobal.MMessage.FindMessage(4, 3) & " " & rc
            Return False
        End If

        Try
            ' The connection is used through its BLLDevice type to enable chips and send all
            ' authorizations; an exception also disconnects.
            CType(GGlobal._bll, BLLDevice).EnableChips()
            CType(GGlobal._bll, BLLDevice).SendAllAuthorizations()
        Catch ex As Exception
            GGlobal._bll.Disconnect()
            errorMsg = GGlobal.MMessage.FindMessage(4, 3) & " " & ex.Message
            Return False
        End Try

        ' Tray count, Param and heating are set while the connection is still open.
        InitParameters()

        GGlobal._bll.Disconnect()

        Return True
    End Function

    ''' <summary>
    ''' Reruns heating setup only, not the tray count or Param, then clears bInitAfterError.
    ''' </summary>
    Private Sub ReInitParameters()
        InitHeating()
        GGlobal.bInitAfterError = False
    End Sub

    ''' <summary>
    ''' Needs an open connection. CO_ReadNbTrays fills GGlobal.NBTrays, and the value 3 enables tray
    ''' selection in GetTicket. Param is then reloaded from Config and heating applied.
    ''' </summary>
    Private Sub InitParameters()
        GGlobal.NBTrays = Co370.CO_ReadNbTrays()
        Param.Load(Config)

        InitHeating()
    End Sub

    ''' <summary>
    ''' With metamorphosis, preheating is set to 1 and then 10000, and the wait form checks the head
    ''' temperature; without it preheating is set to 0. CheckTemperature also calls this to reheat a
    ''' cold head.
    ''' </summary>
    Private Sub InitHeating()
        If Me._IsMetamorphosisUsed Then
            Co370.CO_SetPreheating(1)
            Co370.CO_SetPreheating(10000)

        Else
            Co370.CO_SetPreheating(0)
        End If

        If Me._IsMetamorphosisUsed Then
            frmWait.CheckTemperature()
        End If
    End Sub

    '*********************************************************************
    '* Fonction : IsTicketReady
    '*
    '* Objet : Vérifie si le ticket est positionné dans le coder
    '*         Positionne le ticket si possible
    '*
    '* Retour : TRUE le ticket est OK
    '*               FALSE il y a un problème avec le ticket, on passe la requete Errored
    '****************************************************************************************
    Private Function IsTicketReady(request As GRequest) As Boolean
        ' Up reads the secure medium through BLLDevice.ReadDirectory, and an exception gives
        ' krReadingMediaError. Source 0 cannot be checked and fails with krPaperSourceError. Other
        ' sources poll the ticket position for 3000 units of GGlobal.GetTickCount.
        Dim PaperSource As EPaperSource
        Dim rc As CO_ERROR

        PaperSource = request.PaperSource
        Select Case PaperSource
            Case EPaperSource.krPaperSourceUp

                Try
                    CType(GGlobal._bll, BLLDevice).ReadDirectory(ReadingUnit.krReadSecureMedia, GAccessControl.GetBllReadFlags())
                Catch ex As Exception
                    request.Status = ERequestStatus.krReadingMediaError
                    Return False
                End Try
            Case 0
                request.Status = ERequestStatus.krPaperSourceError
                Return False
            Case Else
                rc = IsTicketReadyToPrint(3000)
                If rc <> CO_ERROR.CO_ERROR_None Then
                    UpdateRequestWithCoder370Error(request, rc)
                    Return False
                End If

        End Select
        Return True
    End Function


    '*******************************************************************************
    '* Fonction : IsTicketReadyToPrint
    '*
    '* Objet : Vérifie si le ticket est positionné dans le coder
    '*******************************************************************************
    Private Function IsTicketReadyToPrint(TimeOut As Integer) As CO_ERROR
        ' Busy-polls CO_PollTicketPosition until the first flag is set and the second clear, or
        ' until TimeOut has passed since Time1; a failed poll just repeats. With TimeOut 3000 and
        ' Time1 1000, polling stops once GetTickCount reaches 4000.
        Dim bError As Boolean
        Dim prtPosition As Boolean
        Dim Time1 As Integer

        Time1 = GGlobal.GetTickCount()
        Do
            If Co370.CO_PollTicketPosition(bError, prtPosition) = CO_ERROR.CO_ERROR_None Then
                If bError And Not prtPosition Then
                    Return CO_ERROR.CO_ERROR_None
                End If
            End If
        Loop While Time1 + TimeOut > GGlobal.GetTickCount()

        ' On timeout the last prtPosition chooses the error code. A failed poll also leaves it
        ' False, which gives CO_ERROR_TicketNotReady.
        If prtPosition Then
            Return CO_ERROR.CO_ERROR_TicketPosition
        Else
            Return CO_ERROR.CO_ERROR_TicketNotReady
        End If
    End Function

    ''' <summary>
    ''' Gives the next tray for a combined source: 15/20, 17/21 and 18/22 swap between their two
    ''' trays, while 19/23 cycle 1, 2, 3, 1. Other sources return CurrentStack. Neither ByRef
    ''' argument is changed here, so callers store the result themselves.
    ''' </summary>
    Private Function NextStack(ByRef PaperSource As EPaperSource, ByRef CurrentStack As Short) As Short
        Select Case PaperSource
            Case 15, 20
                If CurrentStack = 1 Then
                    NextStack = 2
                End If
                If CurrentStack = 2 Then
                    NextStack = 1
                End If
            Case 17, 21
                If CurrentStack = 1 Then
                    NextStack = 3
                End If
                If CurrentStack = 3 Then
                    NextStack = 1
                End If
            Case 18, 22
                If CurrentStack = 2 Then
                    NextStack = 3
                End If
                If CurrentStack = 3 Then
                    NextStack = 2
                End If
            Case 19, 23
                If CurrentStack = 1 Then
                    NextStack = 2
                End If
                If CurrentStack = 2 Then
                    NextStack = 3
                End If
                If CurrentStack = 3 Then
                    NextStack = 1
                End If
            Case Else
                NextStack = CurrentStack
        End Select
    End Function
    ''' <summary>
    ''' Field types 7, 8, 9, 10 and 13 are the serial-number fields PrepareFields fills from
    ''' Request.SerialNumber; the first match returns True.
    ''' </summary>
    Private Function IsFormatHasSerialNumber(Request As GDevice.GRequest) As Boolean
        Dim bResult As Boolean
        Dim field As GRField
        field = New GRField
        bResult = Request.FindFirstField(field)

        While bResult
            If field.FieldType = 7 Then
                Return True
            End If
            If field.FieldType = 8 Then
                Return True
            End If
            If field.FieldType = 10 Then
                Return True
            End If
            If field.FieldType = 9 Then
                Return True
            End If
            If field.FieldType = 13 Then
                Return True
            End If

            bResult = Request.FindNextField(field)
        End While
        Return False
    End Function
    ''' <summary>
    ''' Types 11 and 12 are the fields PrepareUpidField draws.
    ''' </summary>
    Private Function IsFormatHasUpid(Request As GDevice.GRequest) As Boolean
        Dim bResult As Boolean
        Dim field As GRField
        field = New GRField
        bResult = Request.FindFirstField(field)

        While bResult
            If field.FieldType = 11 Then
                Return True
            End If
            If field.FieldType = 12 Then
                Return True
            End If
            bResult = Request.FindNextField(field)
        End While
        Return False
    End Function

    ''' <summary>
    ''' Draws the UPID fields after encoding. Type 11 gets the first ticket code's
    ''' PermissionSerialNumber, while type 12 is drawn as it stands. Ticket codes are indexed from
    ''' 1.
    ''' </summary>
    Private Sub PrepareUpidField(ByRef Request As GDevice.GRequest)
        Dim bResult As Boolean
        Dim field As GRField
        field = New GRField
        bResult = Request.FindFirstField(field)

        While bResult
            If field.FieldType = 11 Then

                ' For a specimen, the field's own text becomes the first ticket code's permission
                ' serial number, creating the collection and entry when missing. An empty text
                ' ends the whole method at once, so later fields are not drawn.
                If Request.IsSpecimen Then
                    If field.Info = "" Then
                        Return
                    End If
                    If Request.RTicketsCodes Is Nothing Then
                        Request.RTicketsCodes = New GCollectionGRTicketCode()
                    End If
                    If Request.RTicketsCodes.Count = 0 Then
                        Request.RTicketsCodes.Add(New GRTicketCode())
                    End If
                    Request.RTicketsCodes(1).PermissionSerialNumber = field.Info
                End If


                ' Outside these paper sources the UPID is taken from the first ticket code when
                ' set. For these sources, when the first code has no serial yet, the request in
                ' process is re-read every 250 ms for up to about 10 seconds. The value found is
                ' copied in, even if still empty.
                If Not (Request.PaperSource = 16 _
                        Or Request.PaperSource = 1 _
                        Or Request.PaperSource = 32 _
                        Or Request.PaperSource = 12 _
                        Or Request.PaperSource = 15 _
                        Or Request.PaperSource = 19 _
                        Or Request.PaperSource = 17 _
                        Or Request.PaperSource = 13 _
                        Or Request.PaperSource = 18 _
                        Or Request.PaperSource = 14) Then
                    If Request.RTicketsCodes IsNot Nothing AndAlso Request.RTicketsCodes.Count > 0 AndAlso Request.RTicketsCodes(1).PermissionSerialNumber <> "" Then
                        field.Info = Request.RTicketsCodes(1).PermissionSerialNumber
                    End If
                Else
                    ' Si le multicodage sur la Secured Media est actif
                    If Request.RTicketsCodes IsNot Nothing AndAlso Request.RTicketsCodes.Count > 0 Then
                        If Request.RTicketsCodes(1).PermissionSerialNumber = "" Then

                            ' On attend que le Numero de permission soit calculé
                            Dim FirstTime As DateTime
                            Dim RequestRef As New GDevice.GRequest
                            FirstTime = Now
                            Do
                                GDeviceGDevGlobal_definst.GDev.FindRequestInProcess(Request.CashDeskCode, Request.Code, Request.LocalPrinterCode, Request.DistantPrinterCode, RequestRef)
                                GBasicGBGlobal_definst.GB.FSystem.Sleep(250)
                            Loop While RequestRef.RTicketsCodes(1).PermissionSerialNumber = "" And DateDiff(DateInterval.Second, FirstTime, Now) < 10
                            Request.RTicketsCodes(1).PermissionSerialNumber = RequestRef.RTicketsCodes(1).PermissionSerialNumber
                        End If
                        ' Maj du Champ UPID
                        field.Info = Request.RTicketsCodes(1).PermissionSerialNumber
                    End If
                End If
                ' A type 11 field is drawn only when ticket codes exist.
                If Request.RTicketsCodes IsNot Nothing AndAlso Request.RTicketsCodes.Count > 0 Then
                    EditTextField(field)
                End If
            ElseIf field.FieldType = 12 Then
                EditTextField(field)
            End If
            bResult = Request.FindNextField(field)
        End While
    End Sub

    ''' <summary>
    ''' Builds the print layer for the current copy. The layer is cleared and, when BCFlag is set,
    ''' the access-control barcode is drawn first, which also fills BarcodeData and HumanReadableBC
    ''' for type 14 fields. Every field is then drawn by type; types 5, 11, 12 and unknown types
    ''' draw nothing here. Returns False only when the access-control barcode fails.
    ''' </summary>
    Private Function PrepareFields(ByRef Request As GDevice.GRequest, BCFlag As Boolean) As Boolean
        Dim bResult As Boolean
        Dim field As GRField
        field = New GRField

        Co370.CO_ClearLayer()
        BarcodeData = String.Empty
        HumanReadableBC = String.Empty

        If BCFlag Then
            If Not EditAccessControlBarcode(Request) Then
                Return False
            End If
        End If

        bResult = Request.FindFirstField(field)

        While bResult
            ' Auto-increment fields add AutoIncr once per ticket already printed. For example,
            ' Info "100", AutoIncr 5 and NumberOfPrinted 2 give 100 + 5 * 2 = 110. When
            ' NumberOfPrinted is 0, the value is used as is.
            If Not field.AutoIncr = 0 And Not Request.NumberOfPrinted = 0 Then
                Dim newValue As Integer
                newValue = CInt(Val(field.Info) + field.AutoIncr * Request.NumberOfPrinted)
                field.Info = Trim(Str(newValue))
            End If

            Select Case field.FieldType
                Case 1
                    EditTextField(field)

                Case 2
                    EditPictureField(field)

                Case 3 'Barcode
                    EditBarCodeField(field, field.Info, False)

                ' Type 14 takes the access barcode captured above and prints HumanReadableBC
                ' beside it; with BCFlag False both are empty and nothing is drawn.
                Case 14 'Information sur le code à barres
                    ' Information à placer à coté du code à barres
                    field.Info = BarcodeData
                    EditBarCodeField(field, HumanReadableBC, False)

                Case 4
                    ' Type 4 treats Info as a VB6 format pattern for the current date and time.
                    field.Info = VB6.Format(Now, field.Info)
                    EditTextField(field)

                Case 6 'Picture data
                    If field.Info <> "" Then
                        EditPictureField(field)
                    End If

                Case 7, 8, 9, 10, 13
                    ' Specimen paper requests take the field text as serial number. Other paper
                    ' requests with no serial yet re-read the request in process every 250 ms for
                    ' up to about 10 seconds. Non-paper requests use SerialNumber as it stands.
                    If Request.IsPaper Then
                        If (Request.IsSpecimen) Then
                            Request.SerialNumber.Value = field.Info
                        Else
                            If (Request.SerialNumber.Value = "") Then
                                ' S'il n'y aucune Erreur d'impression le champ Serial Number est Deja valué
                                ' Hors dans le cas de Client/Serveur à NumSérie de la requete en cours n'est pas valué,
                                ' cela est deja calculé par la requete de référence.
                                Dim FirstTime As DateTime
                                Dim RequestRef As New GDevice.GRequest
                                FirstTime = Now
                                Do
                                    GDeviceGDevGlobal_definst.GDev.FindRequestInProcess(Request.CashDeskCode, Request.Code, Request.LocalPrinterCode, Request.DistantPrinterCode, RequestRef)
                                    GBasicGBGlobal_definst.GB.FSystem.Sleep(250)
                                Loop While RequestRef.SerialNumber.Value = "" And DateDiff(DateInterval.Second, FirstTime, Now) < 10
                                Request.SerialNumber.Value = RequestRef.SerialNumber.Value
                            End If
                        End If
                    End If
                    ' The serial number is formatted by FormatSerialNumberWithLuhnKey and split on
                    ' '-'. With three parts A-B-C, type 8 keeps A, 9 keeps B, 10 keeps C and 13
                    ' keeps A-B, while type 7 keeps the whole text. Any other part count leaves
                    ' the whole formatted text for every type.
                    field.Info = GBasic.GGBasic.FormatSerialNumberWithLuhnKey(Request.SerialNumber.Value, True)

                    Dim elements() As String
                    elements = field.Info.Split("-"c)
                    Select Case field.FieldType
                        Case 8
                            If elements.Length = 3 Then
                                field.Info = elements(0)
                            End If
                        Case 10
                            If elements.Length = 3 Then
                                field.Info = elements(2)
                            End If
                        Case 9
                            If elements.Length = 3 Then
                                field.Info = elements(1)
                            End If
                        Case 13
                            If elements.Length = 3 Then
                                field.Info = elements(0) & "-" & elements(1)
                            End If
                    End Select
                    EditTextField(field)
            End Select
            bResult = Request.FindNextField(field)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Without a current access control there is nothing to draw and the result is True. krError
    ''' fails, and krNoBarcode succeeds with nothing drawn. Any other status stores the barcode and
    ''' readable text in the class fields and draws both, the text forced on.
    ''' </summary>
    Private Function EditAccessControlBarcode(Request As GDevice.GRequest) As Boolean
        Dim bdResult As CreateBarcodePermissionsView

        If GAccessControl.CurrentAccessControl Is Nothing Then
            Return True
        End If

        bdResult = GAccessControl.CurrentAccessControl.CreateBarcodePermissions(Request)
        Select Case (bdResult.Status)
            Case CreateBarcodePermissionsStatusEnum.krError
                Return False

            Case CreateBarcodePermissionsStatusEnum.krNoBarcode
                Return True

            Case Else
                ' Directions 4 and 3 are folded onto 1 and 2, so the barcode and its readable text
                ' are drawn with direction 1 or 2 only.
                Select Case bdResult.BarcodePrintData.WritingDirection
                    Case 4
                        bdResult.BarcodePrintData.WritingDirection = 1
                    Case 3
                        bdResult.BarcodePrintData.WritingDirection = 2
                End Select

                BarcodeData = bdResult.BarcodePrintData.Info
                HumanReadableBC = bdResult.HumanReadableInformation
                EditBarCodeField(bdResult.BarcodePrintData, bdResult.HumanReadableInformation, True)
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Draws the readable barcode text as a type 1 field at the barcode's Y. It sits 3 units left
    ''' of the barcode X for directions 2 and 3 and 4 units right otherwise. Size is 2 x 2 with
    ''' NewFontsCodingUnit and 1 x 1 otherwise; empty text draws nothing.
    ''' </summary>
    Private Sub EditReadableBC(text As String, x As Integer, y As Integer, dir As Integer)
        Dim humanReadableField As GRField

        If String.IsNullOrEmpty(text) Then
            Return
        End If

        humanReadableField = New GRField

        With humanReadableField
            .FieldType = 1
            .Info = text
            If dir = 2 Or dir = 3 Then
                .XPos = x - 3
            Else
                .XPos = x + 4
            End If
            .YPos = y
            .WritingDirection = dir

            If GDataGDGlobal_definst.GD.GDConfig.NewFontsCodingUnit.Value Then
                .XDim = 2
                .YDim = 2
            Else
                .XDim = 1
                .YDim = 1
            End If
        End With

        EditTextField(humanReadableField)
    End Sub

    ''' <summary>
    ''' Reads a permission without printing. Encoded sources feed the ticket, call
    ''' GKDEncode.ReadPermission and eject it unless Up. Paper sources scan a barcode into
    ''' Request.BarcodeData. A failed feed disconnects and returns False without touching Status.
    ''' </summary>
    Public Function ReadPermission(Request As GDevice.GRequest) As Boolean Implements GDevice.IPrinterReadPermission.ReadPermission
        Dim BarCodeRead As Boolean = True
        If Not OpenPortNoUpdateRequest(Request) Then Return False

        If GGlobal.bInitAfterError Then
            ReInitParameters()
        End If

        Select Case Request.PaperSource
            Case 2, 4, EPaperSource.krPaperSourceUp, 9, 10,
                11, 20, 21, 22,
                23
                Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
                If Not GetTicket(Request) Then
                    GGlobal._bll.Disconnect()
                    Return False
                End If

                GKDEncode.ReadPermission(GGlobal._bll, Request, Request.PaperSource = EPaperSource.krPaperSourceUp)

                If Request.PaperSource <> EPaperSource.krPaperSourceUp Then
                    Co370.CO_ExitTicket()
                End If

            Case 1, 12, 13, 14, 15, 16, 17,
                18, 19, 32
                ' Paper sources are read only when the barcode scanner check passes; otherwise no
                ' ticket is fed and BarCodeRead stays True, giving krSuccess.
                If Co370.CO_CheckBarcodeScanner() = CO_ERROR.CO_ERROR_None Then
                    Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
                    If Not GetTicket(Request) Then
                        GGlobal._bll.Disconnect()
                        Return False
                    End If

                    BarCodeRead = ReadBarCode(Request)
                    Co370.CO_ExitTicket()
                End If
        End Select

        ' Success is reported unless no ticket came or a barcode was looked for and not read.
        Request.Status = If(BarCodeRead, ERequestStatus.krSuccess, ERequestStatus.krReadingMediaError)
        GGlobal._bll.Disconnect()
        Return BarCodeRead
    End Function

    ''' <summary>
    ''' Tries up to three reads, with the third argument 240, 340 and 440, and stops at the first
    ''' non-empty result, stored in Request.BarcodeData. Three empty reads return False and leave
    ''' BarcodeData unchanged.
    ''' </summary>
    Private Function ReadBarCode(ByRef Request As GDevice.GRequest) As Boolean
        Dim barecode As String
        Dim i As Integer
        barecode = ""
        For i = 1 To 3
            Co370.CO_ReadBarcode(False, 60, 140 + i * 100, barecode)
            If barecode.Length > 0 Then
                Exit For
            End If
        Next i

        If barecode.Length = 0 Then
            Return False
        Else
            Request.BarcodeData = barecode
            Return True
        End If
    End Function

    ''' <summary>
    ''' Recycles encoded tickets or keycards; paper requests are refused with krPaperSourceUnknown
    ''' before the port is opened. Status starts as krSuccess and is changed only where a helper or
    ''' erase failure writes into the request.
    ''' </summary>
    Public Function Recycle(Request As GDevice.GRequest) As GDevice.GDeclaration.ERequestStatus Implements GDevice.IPrinterRecycle.Recycle
        Dim params As PrintParameters

        If Request.IsPaper Then
            Request.Status = ERequestStatus.krPaperSourceUnknown
            Request.UpdateInProcess()
            Return Request.Status
        End If

        Dim RequestThreateNB As Integer
        Dim TotalRequestNB As Integer

        params = GetPrintParameters(Request)

        If Not OpenPortUpdateRequest(Request) Then
            Return Request.Status
        End If
        RequestThreateNB = 0
        TotalRequestNB = 0
        ' Cas de la Cartoucher
        If Request.PaperSource = EPaperSource.krPaperSourceUp Then
            TotalRequestNB = 1
        Else ' Cas du Paper Media
            If Not String.IsNullOrEmpty(Request.SerialNumberToCheck.Value) Then
                ' Cas du Paper media feeding/ recycle Recovery
                ' il faut tenter le traitement sur le ticket feeder
                TotalRequestNB = 1
            End If
        End If
        Request.Status = ERequestStatus.krSuccess
        Dim crErase As CO_ERROR
        ' Each pass feeds a ticket and recycles its encoding. On a thermo-rewrite support the heat
        ' is checked and the ticket erased with bEject True; other supports just eject.
        Do
            If TotalRequestNB > 0 And TotalRequestNB = RequestThreateNB Then
                Exit Do
            End If
            RequestThreateNB = RequestThreateNB + 1

            Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
            If Not GetTicket(Request) Then
                Exit Do
            End If
            Select Case Request.PaperSource
                Case EPaperSource.krPaperSourceUp
                    If Not GKDEncode.Recycle(GGlobal._bll, Request, True) Then
                        Exit Do
                    End If

                Case Else
                    If Not GKDEncode.Recycle(GGlobal._bll, Request, False) Then
                        Co370.CO_ExitTicket()
                        Exit Do
                    End If

                    ' Metamorphosis

                    If params.IsThermoRewrite Then
                        If Not CheckTemperature(Request) Then
                            Co370.CO_ExitTicket()
                            Exit Do
                        End If

                        crErase = EraseTicketThermoRewrite(params, True)

                        If crErase <> CO_ERROR.CO_ERROR_None Then
                            UpdateRequestWithCoder370Error(Request, crErase)
                            Co370.CO_ExitTicket()
                            Exit Do
                        End If
                    Else
                        Co370.CO_ExitTicket()
                    End If
            End Select
        Loop

        ' Both Quantity and NumberOfPrinted are set from NumberOfRecycledKeycard, whatever ended
        ' the loop.
        Request.NumberOfPrinted = Request.NumberOfRecycledKeycard
        Request.Quantity = Request.NumberOfRecycledKeycard
        Request.UpdateInProcess()

        GGlobal._bll.Disconnect()

    End Function


    ''' <summary>
    ''' Keycard requests only. After a Normal-mode feed, ReadRental reads the rental data with the
    ''' Up flag taken from IsKeycardExternal, and a non-Up ticket is ejected. LErr is also the
    ''' normal end, so on every path after the port opened NumberOfPrinted becomes Quantity. Status
    ''' then holds whatever ReadRental or an earlier failure left.
    ''' </summary>
    Public Function RentalRead(Request As GDevice.GRequest) As GDevice.GDeclaration.ERequestStatus Implements GDevice.IPrinterRental.RentalRead
        If Not OpenPortUpdateRequest(Request) Then
            Return Request.Status
        End If

        If Not GetStatusInternal(Request) Then
            GoTo LErr
        End If

        If Request.IsKeyCard() Then
            Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)

            If Not GetTicket(Request) Then
                GoTo LErr
            End If

            ReadRental(GGlobal._bll, Request, Request.IsKeycardExternal)

            If Request.PaperSource <> EPaperSource.krPaperSourceUp Then
                Co370.CO_ExitTicket()
            End If
        Else
            Request.Status = ERequestStatus.krPaperSourceUnknown
        End If

LErr:

        Request.NumberOfPrinted = Request.Quantity

        Request.LogMessage = "GSD360.RentalRead (2) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
        Request.UpdateInProcess()

        GGlobal._bll.Disconnect()

        Return Request.Status
    End Function

    ''' <summary>
    ''' Writes rental data on an encoded ticket or keycard with RentalCode, then prints the fields
    ''' on non-Up tickets. It follows Edit's sequence for a single copy, ending as
    ''' krKeycardPresented for Up and krSuccess otherwise.
    ''' </summary>
    Public Function RentalWrite(Request As GDevice.GRequest) As GDevice.GDeclaration.ERequestStatus Implements GDevice.IPrinterRental.RentalWrite
        Dim params As PrintParameters

        params = GetPrintParameters(Request)

        If Not OpenPortUpdateRequest(Request) Then
            Return Request.Status
        End If

        If Not GetStatusInternal(Request) Then
            GoTo LErr
        End If

        Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
        If Not GetTicket(Request) Then
            GoTo LErr
        End If

        Select Case Request.PaperSource
            Case 0, 2, 4, EPaperSource.krPaperSourceUp, 9, 10,
                 11, 20, 21, 22, 23
                ' Combined-tray sources 20 to 23 get one more feed in Normal mode when the ticket
                ' is not in place; the others fail.
                If Not IsTicketReady(Request) Then
                    If Not (Request.PaperSource = 20 _
                            Or Request.PaperSource = 21 _
                            Or Request.PaperSource = 22 _
                            Or Request.PaperSource = 23) Then
                        GoTo LErr
                    End If
                    Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)

                    If Not GetTicket(Request) Then
                        GoTo LErr
                    End If
                End If

                ' After RentalCode, non-Up tickets have their fields printed without the access
                ' barcode and without an erase.
                If Not RentalCode(GGlobal._bll, Request, (Request.PaperSource = EPaperSource.krPaperSourceUp)) Then
                    Co370.CO_ExitTicket()
                    GoTo LErr
                End If
                If Request.PaperSource <> EPaperSource.krPaperSourceUp Then

                    PrepareFields(Request, False)
                    If Not EditFields(Request, params, False) Then
                        Co370.CO_ExitTicket()
                        GoTo LErr
                    End If

                End If
            Case Else
                Request.Status = ERequestStatus.krPaperSourceUnknown
                GoTo LErr

        End Select

        If Request.PaperSource = EPaperSource.krPaperSourceUp Then
            Request.Status = ERequestStatus.krKeycardPresented
        Else
            Request.Status = ERequestStatus.krSuccess
        End If
        Request.NumberOfPrinted = Request.Quantity

LErr:
        Request.UpdateInProcess()

        GGlobal._bll.Disconnect()

        Return Request.Status

    End Function

    ''' <summary>
    ''' Handles one monetic step on an encoded ticket or keycard. Insert only feeds, Read and Write
    ''' feed and then call ReadMonetic or WriteMonetic, and Eject exits a non-Up ticket. Sources
    ''' outside the accepted list fail with krPaperSourceUnknown before the port is opened.
    ''' </summary>
    Public Function TreatMonetic(Request As GDevice.GRequest) As GDevice.GDeclaration.ERequestStatus Implements GDevice.IPrinterMonetic.TreatMonetic
        Dim bEjectAtEnd As Boolean

        Select Case Request.PaperSource
            Case 2, 4, EPaperSource.krPaperSourceUp, 9, 10, 11, 20, 21, 22, 23
                ' Cas accepté
            Case Else
                Request.Status = ERequestStatus.krPaperSourceUnknown
                GoTo LErr
        End Select
        If Not OpenPortUpdateRequest(Request) Then Return Request.Status


        If GGlobal.bInitAfterError Then
            ReInitParameters()
        End If

        Select Case Request.MoneticFunction
            Case ERTRequestMoneticType.krMoneticInsert, ERTRequestMoneticType.krMoneticRead, ERTRequestMoneticType.krMoneticWrite

                Co370.CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE.CO_OPTIMIZEPRINTMODE_Normal)
                If Not GetTicket(Request) Then
                    GoTo LErr
                End If

            Case ERTRequestMoneticType.krMoneticEject
                If Request.PaperSource <> EPaperSource.krPaperSourceUp Then
                    Co370.CO_ExitTicket()
                End If
                Request.Status = ERequestStatus.krSuccess
                GoTo LErr
            Case Else ' Doit être une erreur
                Request.Status = ERequestStatus.krMoneticProtocol
                Request.StatusText = "Invalid monetic function: " & Request.MoneticFunction.ToString
                GoTo LErr
        End Select


        ' A ticket is ejected at the end only when MoneticWithEject is set and it is not an Up
        ' keycard. Errors before this line leave bEjectAtEnd False.
        bEjectAtEnd = Request.MoneticWithEject And Request.PaperSource <> EPaperSource.krPaperSourceUp

        Select Case Request.MoneticFunction
            Case ERTRequestMoneticType.krMoneticInsert
            Case ERTRequestMoneticType.krMoneticRead
                If Not ReadMonetic(GGlobal._bll, Request, Request.PaperSource = EPaperSource.krPaperSourceUp) Then
                    GoTo LErr
                End If
            Case ERTRequestMoneticType.krMoneticWrite
                If Not WriteMonetic(GGlobal._bll, Request, Request.PaperSource = EPaperSource.krPaperSourceUp) Then
                    GoTo LErr
                End If
        End Select

        Request.Status = ERequestStatus.krSuccess
LErr:
        If bEjectAtEnd Then
            Co370.CO_ExitTicket()
        End If

        Request.LogMessage = "GSD360.TreatMonetic (1) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
        Request.UpdateInProcess()

        GGlobal._bll.Disconnect()

        Return Request.Status

    End Function

    ''' <summary>
    ''' Creates the Config and message objects and sets the starting trays for the combined sources:
    ''' 1 for pairs 1/2, 1/3 and all three, 2 for pair 2/3.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Config = New GBasic.GConfig
        'Creation de l'objet de traitement des messages
        GGlobal.MMessage = New GBasic.GMMessage

        Stack1_2 = 1
        Stack1_2_3 = 1
        Stack1_3 = 1
        Stack2_3 = 2

    End Sub
#End Region ' end Menus Pilotes

#Region "GGSD360"
    Public Sub New(Printer As GDevice.GPrinter)
        MyBase.New(Printer)

        Me.Param = New GParam
        Class_Initialize_Renamed()
    End Sub
#End Region ' end GGSD360

#Region "Dispose"
    Public Overrides Sub Dispose()

    End Sub

#End Region ' end Dispose


#Region "Functions Coder370"
    ''' <summary>
    ''' Sets the erase strobe, then erases from 0 to EraseLength * ppm, so 40 becomes 480 on a TX
    ''' printer. Cancel and Recycle pass bEject True and send no CO_ExitTicket afterwards on
    ''' success; EditFields passes False so printing can follow.
    ''' </summary>
    Friend Function EraseTicketThermoRewrite(pparams As PrintParameters, bEject As Boolean) As CO_ERROR
        ' metamorphosis perso -> Il faut laisser un chemin de 2mm non vierge 
        ' metamorphosis olié -> Il faut laisser un chemin de 2.5mm non vierge
        Dim rc As CO_ERROR
        rc = ApplyStrobe(pparams, True)
        If rc <> CO_ERROR.CO_ERROR_None Then
            Return rc
        End If

        Return Co370.CO_EraseTicket(bEject, 0, pparams.EraseLength * ppm)
    End Function

    ''' <summary>
    ''' Sets the print strobe and builds the print mode from flags. ACCURATE_POS is added with
    ''' metamorphosis and AUTO_RETRACT when bAutoRetract is set, so both together send the OR of the
    ''' two. An error from the strobe stops before printing.
    ''' </summary>
    Friend Function PrintTicket(pparams As PrintParameters, bAutoRetract As Boolean) As CO_ERROR
        Dim rc As CO_ERROR
        Dim mode As CO_PRINT_MODE

        rc = ApplyStrobe(pparams, False)
        If rc <> CO_ERROR.CO_ERROR_None Then
            Return rc
        End If

        mode = 0
        If pparams.UseMetamorphosis Then
            mode = mode Or CO_PRINT_MODE.CO_PRINT_MODE_ACCURATE_POS
        End If
        If bAutoRetract Then
            mode = mode Or CO_PRINT_MODE.CO_PRINT_MODE_AUTO_RETRACT
        End If

        Return Co370.CO_PrintTicket(mode)
    End Function
#End Region

#Region "Gestion des mises à jour du logiciel qui tourne sur le Printer"

#Region "IFirmwareUpdatable"
    ''' <summary>
    ''' Offers at most one update. The printer version 'aa.bb.cc' becomes 'aabbcc' and is compared
    ''' with the six characters after TX in each TX??????.x70 file of the printer type's update
    ''' directory; the highest name above it wins. For example version 01.02.03 gives 010203;
    ''' TX010300 and TX010205 both qualify and TX010300 is returned. Connection failure, an
    ''' unreadable version, no directory or no newer file return Nothing.
    ''' </summary>
    Public Function QueryFirmwareUpdates() As GDevice.GFirmwareUpdate() Implements GDevice.IFirmwareUpdatable.QueryFirmwareUpdates
        Dim printerVer As String
        Dim devVer As String
        Dim updateDir As String
        Dim updateFiles() As String
        Dim latestFile As String
        Dim latestFileVer As String

        Try
            GGlobal._bll.Connect()
        Catch ex As Exception
            Return Nothing
        End Try

        printerVer = GetPrinterVersion()
        GGlobal._bll.Disconnect()


        If String.IsNullOrEmpty(printerVer) Then
            Return Nothing
        End If

        devVer = printerVer.Substring(0, 2) & printerVer.Substring(3, 2) & printerVer.Substring(6, 2)

        updateDir = Printer.PrinterType.GetFirmwareUpdateDirectory()
        If String.IsNullOrEmpty(updateDir) Then
            Return Nothing
        End If

        updateFiles = System.IO.Directory.GetFiles(updateDir, "TX??????.x70")
        latestFile = Nothing
        latestFileVer = Nothing
        For Each f As String In updateFiles
            Dim updateVer As String
            updateVer = New System.IO.FileInfo(f).Name.Substring(2, 6)
            ' latestFileVer starts as Nothing, which VB string comparison treats as an empty
            ' string, so the first newer file always qualifies.
            If (updateVer > devVer) And (updateVer > latestFileVer) Then
                latestFileVer = updateVer
                latestFile = IO.Path.Combine(updateDir, f)
            End If
        Next

        If latestFile Is Nothing Then
            Return Nothing
        End If

        Return New GFirmwareUpdate() {New GFirmwareUpdate(latestFile)}
    End Function

    ''' <summary>
    ''' Expects a release string starting with 'COx70TX ' and returns the eight characters after
    ''' that prefix, the form QueryFirmwareUpdates slices at positions 0, 3 and 6. Any other prefix
    ''' returns Nothing.
    ''' </summary>
    Private Function GetPrinterVersion() As String
        Dim str As String

        str = Co370.CO_PollPrinterVersion(CO_PRINTERVERSION.CO_PRINTERVERSION_Release)
        If Not str.StartsWith("COx70TX ") Then
            Return Nothing
        End If

        str = str.Substring("COx70TX ".Length, 8)
        If str(2) <> "." And str(5) <> "." Then
            Return Nothing
        End If

        Return str
    End Function

    Private _dtStartFirmwareUpdate As DateTime

    ''' <summary>
    ''' Records the start time for GetFirmwareUpdateProgress, sends the file with
    ''' Co370.UpdateFirmware, waits 10 seconds and reads the version for the trace. True means the
    ''' file was sent without exception; the new version is only logged.
    ''' </summary>
    Public Function ApplyFirmwareUpdate(firmwareUpdate As GDevice.GFirmwareUpdate) As Boolean Implements GDevice.IFirmwareUpdatable.ApplyFirmwareUpdate
        _dtStartFirmwareUpdate = DateTime.Now

        Dim printerVer As String

        Try
            GGlobal._bll.Connect()
        Catch ex As Exception
            GGlobal.Trace(GBasicCS.TraceLevel.Error, "Error Update firmware {0} : Device not connected - {1}", firmwareUpdate.Filename, ex)
            Return False
        End Try

        Try
            Co370.UpdateFirmware(firmwareUpdate.Filename)
        Catch ex As Exception
            GGlobal.Trace(GBasicCS.TraceLevel.Error, "Error Update firmware {0} : {1}", firmwareUpdate.Filename, ex)
            GGlobal._bll.Disconnect()
            Return False
        End Try

        ' 10 sec de temps mort le temps que la MAJ commence à etre appliquée
        Threading.Thread.Sleep(10000)
        printerVer = GetPrinterVersion()

        GGlobal.Trace(GBasicCS.TraceLevel.Info, "Update firmware {0} : Success (new Version={1})", firmwareUpdate.Filename, printerVer)

        ' On se deconnecte sans attendre à la fin de la la commande Co370.UpdateFirmware, 
        ' le temps que la MAJ soit suivie par GBTSplashScreen.exe
        GGlobal._bll.Disconnect()
        Return True
    End Function

    ''' <summary>
    ''' Estimates progress from time since ApplyFirmwareUpdate started: 0 to 75 over the first 45
    ''' seconds, then 75 to 100 over the next 45, capped at 100. For example 30 seconds gives 50, 60
    ''' seconds gives 75 + CInt(8.33) = 83, and 90 seconds or more gives 100. Before any update the
    ''' start time is Nothing and progress is 0; the state is always Downloading.
    ''' </summary>
    Public Function GetFirmwareUpdateProgress() As GDevice.FirmwareUpdateProgress Implements GDevice.IFirmwareUpdatable.GetFirmwareUpdateProgress
        Dim progress As Integer
        If _dtStartFirmwareUpdate = Nothing Then
            progress = 0
        Else
            Dim ellapsedSec As Double = System.DateTime.Now.Subtract(_dtStartFirmwareUpdate).TotalSeconds
            If ellapsedSec < 0 Then
                progress = 0
            ElseIf ellapsedSec < 45 Then
                ' La télécharge est estimée à 75% de temps
                progress = CInt(ellapsedSec / 45 * 75)
            Else
                ' Les derniers 25% de temps cervent à patienter sur la fin de fichier Flashed
                progress = 75 + CInt((ellapsedSec - 45) / 45 * 25)
                If progress > 100 Then progress = 100
            End If
        End If
        Return New GDevice.FirmwareUpdateProgress(progress, FirmwareDownloadStateEnum.Downloading)
    End Function
#End Region


#End Region

End Class
