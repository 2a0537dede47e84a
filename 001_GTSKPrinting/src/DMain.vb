' Runs a single-instance printing task. Main sets up the tray icon and start mode, closes out
' requests left in the INPROCESS folder, loads every local printer driver and then runs the
' printing form. Requests come from FindRequest unless printing is paused. TreatRequest moves each
' one from WAIT to INPROCESS, picks a driver by local printer code and calls a handler for its
' request type; most handlers poll the INPROCESS copy until it reaches a final status. The module
' shares the loaded driver list, the pause flags and a per-code cache that lets duplicates reuse
' their original's outcome. frmPrinting must be assigned before UpdateContext runs.
Imports GDevice
Imports GUI
Imports GBasic
Imports GDeclaration = GDevice.GDeclaration

Module DMain
    Private Const MyDomain As GDeclarationTSK.EUITSKPDomain = GDeclarationTSK.EUITSKPDomain.EUITDTskPrinting
    Public frmPrinting As frmGTSKPrinting
    Public TSK As GGTSKPrinting
    Public Config As New GBasic.GConfig
    Public MMessage As New GMMessage
    Public MyNotifyIcon As New NotifyIcon
    Public TskStartMode As GDevice.GTskPrinting.StartModeEnum
    ''' <summary>
    ''' Display mode passed to the form by UpdateContext; a menu pause maps to PausedByMenu, and a
    ''' config or file pause alone maps to PausedBySystem.
    ''' </summary>
    Public Enum TskModeEnum
        Run
        PausedByMenu
        PausedBySystem
    End Enum

    Private Enum ELabel
        ERequestFound = 0
        EStarting = 1
        EPrinter = 2
        EStartingNotPossible = 3
        EPrinterNotDefined = 4
        EFinished = 5
        EErrorLoad = 6
    End Enum

    ''' <summary>
    ''' Holds only drivers that passed Init and reported Printed status in LoadPrinters. GetPrinter
    ''' searches this list and ExitTask disposes each entry.
    ''' </summary>
    Public _printers As New List(Of GDevice.GPrinterDriver)
    Public TimerValue As Integer
    Public bPausedByMenu As Boolean
    ''' <summary>
    ''' Updated only inside CheckTskPaused, and only while neither the menu nor the config pause is
    ''' set, so it can be stale during those pauses.
    ''' </summary>
    Public bPausedByFile As Boolean
    Public bPausedByConfig As Boolean
    Public bShowMenuAdmin As Boolean
    ''' <summary>
    ''' Set only when "g7" is on the command line. It is copied to each found request's TraceRequest
    ''' and makes RequestEdit append the driver's error text as trace data.
    ''' </summary>
    Public bSaveRequest As Boolean

    ''' <summary>
    ''' Splits the command line at single spaces and compares each token with Parameter, ignoring
    ''' case, stopping at the first match. Example: "g7 -save" with "-SAVE": the first space is at
    ''' 3, so the token is "g7" and StartPos becomes 4; no further space gives EndPos 9 and the
    ''' token "-save", which matches. An empty line makes EndPos equal Len+1 at once, so the loop
    ''' never runs and the result is False. Double spaces yield empty tokens, which match no
    ''' non-empty parameter.
    ''' </summary>
    Private Function CheckParameter(ByVal CommandLine As String, ByVal Parameter As String) As Boolean
        Dim StartPos As Integer = 1
        Dim EndPos As Integer = 1
        Dim Found As Boolean
        Found = False
        Do While Not Found And (EndPos <> Len(CommandLine) + 1)
            EndPos = InStr(StartPos, CommandLine, " ", CompareMethod.Text)
            If EndPos = 0 Then
                EndPos = Len(CommandLine) + 1
            End If
            Found = (StrComp(Mid(CommandLine, StartPos, EndPos - StartPos), Parameter, CompareMethod.Text) = 0)
            StartPos = EndPos + 1
        Loop
        CheckParameter = Found
    End Function
    ''' <summary>
    ''' Always traces at Error level; the message box is shown only outside AutoRun, so AutoRun
    ''' never waits on a dialog.
    ''' </summary>
    Public Sub ErrorDisplay(msg As String, Optional title As String = "")

        Trace(GBasicCS.TraceLevel.Error, msg)
        If (TskStartMode <> GDevice.GTskPrinting.StartModeEnum.AutoRun) Then
            If (title = "") Then
                MsgBox(msg, MsgBoxStyle.Exclamation)
            Else
                MsgBox(msg, MsgBoxStyle.Exclamation, title)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Thin wrapper that hands the format string and arguments unchanged to the device trace
    ''' engine.
    ''' </summary>
    Public Sub Trace(ByVal level As GBasicCS.TraceLevel, ByVal format As String, ParamArray [params] As Object())
        GGDevice.TracePrintEngine.Print(level, format, [params])
        Return
    End Sub

    ''' <summary>
    ''' Disposes every loaded driver before closing the form. Closing the form ends Application.Run
    ''' in Main, whose Finally block then releases the tray icon.
    ''' </summary>
    Public Sub ExitTask()
        Dim Printer As GPrinterDriver

        For Each Printer In _printers
            Printer.Dispose()
        Next Printer

        frmPrinting.Close()
    End Sub

    ''' <summary>
    ''' While paused, returns Nothing without asking for a request. Otherwise FindRequestWait fills
    ''' a new request and Nothing means none was found.
    ''' </summary>
    Public Function FindRequest() As GRequest

        If CheckTskPaused() = True Then

            Return Nothing
        Else

            Dim Request As New GRequest

            'Find request for me
            If GDeviceGDevGlobal_definst.GDev.FindRequestWait(Request) = True Then

                ' Copies the -save setting onto the request so its own tracing follows the command
                ' line.
                Request.TraceRequest = bSaveRequest
                Return Request
            Else

                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Remembers, per request code, the outcome of each non-duplicate request: whether it reached a
    ''' printed state, its serial number and the permission serial of ticket entry 1. A later
    ''' duplicate whose code is the original code plus "-D" reads it back in TreatRequest. The
    ''' shared dictionary is emptied whenever a request with batch order 1 or less is added, so
    ''' lookups only see the current batch.
    ''' </summary>
    Private Class CacheData

        Public OkPrint As Boolean
        Public SerialNumber As String
        Public Upid As String
        Public RequestType As GDeclaration.ERequestType
        'Last info statistic
        Private Shared _cache As New Dictionary(Of String, CacheData)

        Public Sub New(requestTypeValue As GDeclaration.ERequestType, okPrintValue As Boolean, serialNumberValue As String, upidValue As String)
            MyBase.New()

            Me.RequestType = requestTypeValue
            Me.OkPrint = okPrintValue
            Me.SerialNumber = serialNumberValue
            Me.Upid = upidValue
        End Sub

        ''' <summary>
        ''' Replaces the dictionary with a new one rather than clearing it.
        ''' </summary>
        Public Shared Sub ResetCache()

            _cache = New Dictionary(Of String, CacheData)
        End Sub

        ''' <summary>
        ''' Duplicates are never stored, so every entry describes an original request.
        ''' </summary>
        Public Shared Sub AddToCache(r As GRequest)
            If r.IsDuplicate() Then
                Return
            End If

            ' A batch order of 0 or 1 marks the start of a batch, so the earlier batch's entries
            ' are dropped before this one is stored.
            If (r.BatchNumOrder <= 1) Then
                ResetCache()
                DMain.Trace(GBasicCS.TraceLevel.Trace1, "Reset Cache")
            End If

            Dim isPrinted As Boolean
            ' Printed, ReadingUPID and WritingUPID all count as printed. A request that is still
            ' writing its UPID is therefore cached as printed.
            Select Case r.Status
                Case GDeclaration.ERequestStatus.Printed,
                        GDeclaration.ERequestStatus.ReadingUPID,
                        GDeclaration.ERequestStatus.WritingUPID
                    isPrinted = True
                Case Else
                    isPrinted = False
            End Select

            Dim ticketUpid As String = String.Empty
            ' Falls back to an empty UPID when there are no ticket codes or entry 1 has no
            ' permission serial number.
            If (r.RTicketsCodes IsNot Nothing AndAlso Not r.RTicketsCodes.Count <= 0 AndAlso Not [String].IsNullOrEmpty(r.RTicketsCodes(1).PermissionSerialNumber)) Then
                ticketUpid = r.RTicketsCodes(1).PermissionSerialNumber
            End If

            Dim msg As String = "Type=" + r.RequestType.ToString() + " Code=" + r.Code.Value + " OkPrint=" + isPrinted.ToString + " SerialNumber=" + r.SerialNumber.Value + " UPID=" + ticketUpid
            Dim data As CacheData = Nothing
            ' An existing code is updated in place; RequestType keeps the value from the first
            ' insertion.
            If (_cache.TryGetValue(r.Code.Value, data)) Then
                With data
                    .OkPrint = isPrinted
                    .SerialNumber = r.SerialNumber.Value
                    .Upid = ticketUpid
                End With
                DMain.Trace(GBasicCS.TraceLevel.Trace1, "UpdateCache : " + msg)
            Else
                ' Any exception from Add is traced, and the request continues uncached.
                Try
                    Call _cache.Add(r.Code.Value, New CacheData(r.RequestType, isPrinted, r.SerialNumber.Value, ticketUpid))
                    DMain.Trace(GBasicCS.TraceLevel.Trace1, "AddToCache : " + msg)
                Catch ex As Exception
                    DMain.Trace(GBasicCS.TraceLevel.Trace1, "AddToCache failed! Code=" + r.Code.Value + ControlChars.CrLf + ex.ToString())
                End Try


            End If
        End Sub

        ''' <summary>
        ''' Only codes ending in "-D" are looked up, with the suffix removed. For example "A123-D"
        ''' is looked up as "A123". Any other code returns False and leaves data untouched, so
        ''' callers must check the result before using data.
        ''' </summary>
        Public Shared Function TryGetFromCache(r As GRequest, ByRef data As CacheData) As Boolean
            Dim code As String = r.Code.Value
            If Not code.EndsWith("-D") Then
                Return False
            End If
            code = code.Substring(0, code.Length - 2)

            Dim result As Boolean = _cache.TryGetValue(code, data)
            If (result) Then
                DMain.Trace(GBasicCS.TraceLevel.Trace1, "Found in cache : Type=" + r.RequestType.ToString() + " Code=" + code + " OkPrint=" + data.OkPrint.ToString + " SerialNumber=" + data.SerialNumber + " UPID=" + data.Upid)
            Else
                DMain.Trace(GBasicCS.TraceLevel.Trace1, "Not found in cache : Code=" + code)
            End If
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Moves the request file from WAIT to INPROCESS, or for a cached duplicate rewrites it there,
    ''' then finds the driver and calls the handler for the request type. File-stage errors go to
    ''' TreatError2. After that stage, errors propagate normally.
    ''' </summary>
    Public Sub TreatRequest(Request As GRequest)
        Dim bOk As Boolean
        Dim FileWait As New GBasicFile
        Dim FileINProcess As New GBasicFile

        FileWait.Path = Request.GetFileName("PRINT\WAIT")
        FileINProcess.Path = Request.GetFileName("PRINT\INPROCESS")
        On Error GoTo TreatError2
        ' An INPROCESS copy left from earlier is deleted first so the move below does not hit an
        ' existing file.
        If FileINProcess.IsAccessible() = True Then
            bOk = FileINProcess.Delete()
        End If

        Dim data As CacheData = Nothing
        ' For a duplicate whose original is cached: when the original WritePermission did not
        ' print, the duplicate is saved as fully printed and its WAIT file deleted, and it never
        ' reaches a printer.
        If (Request.IsDuplicate() AndAlso CacheData.TryGetFromCache(Request, data)) Then
            ' Duplicate, hack due to GTSK Lecture Permission BUG !!
            If ((Not data.OkPrint) And (data.RequestType = GDeclaration.ERequestType.WritePermission)) Then
                Request.NumberOfPrinted = Request.Quantity
                Request.Status = GDeclaration.ERequestStatus.Printed
                bOk = Request.Save(FileINProcess.Path)
                If (bOk) Then
                    bOk = FileWait.Delete()
                End If
                ' skip request (not to do on printer)
                Return
            End If
            ' For Duplicate reversed request
            If (data.OkPrint) Then
                ' When the original printed, a blank serial number and a blank ticket permission
                ' serial are filled from the cache. The request is saved to INPROCESS and WAIT is
                ' deleted, instead of being moved, so these values are written.
                If String.IsNullOrEmpty(Request.SerialNumber.Value) Then
                    Request.SerialNumber.Value = data.SerialNumber
                End If
                If ((Request.RTicketsCodes IsNot Nothing AndAlso Not Request.RTicketsCodes.Count <= 0 AndAlso String.IsNullOrEmpty(Request.RTicketsCodes(1).PermissionSerialNumber))) Then
                    Request.RTicketsCodes(1).PermissionSerialNumber = data.Upid
                End If
            End If
            bOk = Request.Save(FileINProcess.Path)
            If (bOk) Then
                bOk = FileWait.Delete()
            End If
        Else
            'Moved file to In Process
            bOk = FileWait.Move(FileINProcess.Path)
        End If

        ' Restores default error handling so errors in the driver handlers are not caught by
        ' TreatError2.
        On Error GoTo 0

        ' find target
        Dim printerDriver As GPrinterDriver = GetPrinter(Request.LocalPrinterCode)
        ' No loaded driver has this local printer code, so PrinterUnavailable is written to the
        ' INPROCESS copy and nothing is printed.
        If printerDriver Is Nothing Then
            Request.Status = GDeclaration.ERequestStatus.PrinterUnavailable
            Request.UpdateInProcess()
            Return
        End If

        ' process request
        Select Case Request.RequestType
            Case GDeclaration.ERequestType.WritePermission
                ' For a real first issue with a main ticket code, the control number must exceed
                ' the last one stored for this company and cash desk. Example: last 120 and
                ' control 120 gives CodeMainTicketCodeDuplicated and no print; control 121 is
                ' saved as the new last number before printing starts.
                If (Not Request.IsSpecimen And Not Request.IsDuplicate() And Request.MainTicketCode.Value <> "") Then
                    Dim lastTicketNumber As GLastTicketNumber = Nothing
                    If (GDeviceGDevGlobal_definst.GDev.FindLastTicketNumber(Request.CompanyCode, Request.CashDeskCode, lastTicketNumber)) Then
                        If (Request.GetControlNumber() <= lastTicketNumber.TicketNumber.Value) Then
                            Request.Status = GDeclaration.ERequestStatus.CodeMainTicketCodeDuplicated
                            bOk = Request.UpdateInProcess()
                            Return
                        End If
                    End If
                    bOk = GDeviceGDevGlobal_definst.GDev.SaveLastTicketNumber(Request.CompanyCode, Request.CashDeskCode, Request.GetControlNumber())
                End If
                RequestEdit(printerDriver, Request)
            Case GDeclaration.ERequestType.ReadPermission
                RequestReadPermission(printerDriver, Request)
            ' Goes through RequestEdit too, where any type other than WritePermission calls the
            ' driver's Cancel instead of Edit.
            Case GDeclaration.ERequestType.PreviewPermission
                RequestEdit(printerDriver, Request)
            Case GDeclaration.ERequestType.Recycle
                RequestRecycle(printerDriver, Request)
            Case GDeclaration.ERequestType.RentalWrite
                RequestRentalWrite(printerDriver, Request)
            Case GDeclaration.ERequestType.RentalRead
                RequestRentalRead(printerDriver, Request)
            Case GDeclaration.ERequestType.GetSerialNumber
                RequestGetSerialNumber(printerDriver, Request)
            Case GDeclaration.ERequestType.CashLoad
                RequestTreatMonetic(printerDriver, Request)
        End Select
        Return

TreatError2:

        ' Visual Basic error 58 means the target file already exists. The INPROCESS copy is
        ' deleted and Resume retries the statement that failed.
        If Err.Number = 58 Then
            'Fichier déja dans INPROCESS : è été delete par tsk 
            If FileINProcess.IsAccessible() = True Then
                bOk = FileINProcess.Delete()
            End If
            Resume
        End If
        ' For any other file error the request is not dispatched. The error is traced with both
        ' paths, and the one-second sleep delays the next attempt by the caller.
        Trace(GBasicCS.TraceLevel.Error, "FindAndTreatRequest : error moving file WAIT->INPROCESS : (" & Err.Number & ") " & Err.Description + ControlChars.CrLf + "Source=" + FileWait.Path + ControlChars.CrLf + "Target=" + FileINProcess.Path)
        GBasicGBGlobal_definst.GB.FSystem.Sleep(1000)
    End Sub

    ''' <summary>
    ''' Builds _printers from the local printers only. The factory may return Nothing for a printer,
    ''' which is skipped. A failed Init or a cancelled status wait returns False at once with a
    ''' message naming the printer, so later printers are not loaded; drivers already added stay in
    ''' the list.
    ''' </summary>
    Public Function LoadPrinters(ByRef strErrorMessage As String) As Boolean
        strErrorMessage = ""

        Dim Printer As GDevice.GPrinter
        Dim Driver As GDevice.GPrinterDriver

        For Each Printer In GDevice.GPrinter.GetAllPrinters()
            If Not Printer.IsLocal Then Continue For

            Driver = GPrinterFactory.GGPrinterFactory.CreatePrinterDriver(Printer)

            If Driver Is Nothing Then

            Else
                ' Init receives whether the task runs in AutoRun mode; only Manual mode shows the
                ' Init error in a message box.
                If Not Driver.Init(TskStartMode = GDevice.GTskPrinting.StartModeEnum.AutoRun, strErrorMessage) Then
                    If String.IsNullOrEmpty(strErrorMessage) Then
                        strErrorMessage = Printer.PrinterName & ": Unknown error"
                    Else
                        strErrorMessage = Printer.PrinterName & ": " & strErrorMessage
                        Trace(GBasicCS.TraceLevel.Error, strErrorMessage)
                        If TskStartMode = GDevice.GTskPrinting.StartModeEnum.Manual Then
                            MsgBox(strErrorMessage, MsgBoxStyle.Critical, Printer.PrinterName)
                        End If
                    End If

                    Return False
                End If

                Dim status As GDeclaration.ERequestStatus = GDeclaration.ERequestStatus.Open
                ' Here Printed is the status that means the printer is ready. Manual mode lets the
                ' user retry the status check as often as needed. Other modes cancel on the first
                ' status that is not Printed and record it in strErrorMessage.
                While status <> GDeclaration.ERequestStatus.Printed

                    status = Driver.GetStatus()
                    If status <> GDeclaration.ERequestStatus.Printed Then
                        Dim statusText As String = GDeviceGDevGlobal_definst.GDev.GetStatus(status)

                        Dim ret As MsgBoxResult
                        If TskStartMode = GDevice.GTskPrinting.StartModeEnum.Manual Then
                            ret = GUI.GMessageBox.RetryCancel(statusText & " : " & status, MMessage.FindMessage(1, 6) & " " + Printer.PrinterName)
                        Else
                            strErrorMessage = statusText & " : " & status & " - " & Printer.PrinterName
                            Trace(GBasicCS.TraceLevel.Error, strErrorMessage)
                            ret = MsgBoxResult.Cancel
                        End If

                        If ret = MsgBoxResult.Cancel Then

                            Return False
                        End If
                    End If
                End While

                _printers.Add(Driver)
            End If
        Next Printer

        Return True
    End Function

    ''' <summary>
    ''' Startup order: start mode from the command line, single-instance check, task Init, start
    ''' signal, cleanup of old INPROCESS requests, printer loading and then the form. Every early
    ''' Return still runs the Finally block, which traces memory use and disposes the tray icon.
    ''' </summary>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Try
            With MyNotifyIcon
                .Icon = GGUI.LoadIconFromAssembly("Printer_Load.ico", System.Reflection.Assembly.GetExecutingAssembly)

                .Visible = True
            End With

            GDevice.GTskPrinting.SetStartMode(Command())
            TskStartMode = GDevice.GTskPrinting.GetStartMode()

            ' UBound of an n-element array is n-1, so a value above 0 means at least one other
            ' process has the same name. This message box is shown in every start mode.
            If UBound(System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)) > 0 Then
                MsgBox("La tâche d'impression est déja lancée")
                Return
            End If

            TSK = New GGTSKPrinting

            If (Not TSK.Init()) Then
                Return
            End If

            GDevice.GTskPrinting.SignalStart()

            CheckOldRequest()

            Dim ErrorMessage As String

            ErrorMessage = Nothing
            Dim printersLoaded As Boolean = LoadPrinters(ErrorMessage)
            If printersLoaded = False Then
                ' The load error is reported through SignalStatus before the task exits; success
                ' is signalled only after any firmware update.
                GDevice.GTskPrinting.SignalStatus(False, ErrorMessage)
                Return
            End If

            ' Firmware updates are offered only outside AutoRun.
            If TskStartMode <> GDevice.GTskPrinting.StartModeEnum.AutoRun Then
                HandleFirmwareUpdate()
            End If

            GDevice.GTskPrinting.SignalStatus(True, Nothing)

            ' "-save" is honoured only together with "g7". For example "g7 -save" sets both flags
            ' and "-save" alone sets neither.
            If CheckParameter(Command(), "g7") Then
                bShowMenuAdmin = True
                bSaveRequest = CheckParameter(Command(), "-save")
            End If

            Trace(GBasicCS.TraceLevel.Normal, "Start")

            frmPrinting = New frmGTSKPrinting()
            Application.Run(frmPrinting)

        Finally
            Trace(GBasicCS.TraceLevel.Normal, "Exit - " + GetMemInfo())
            With MyNotifyIcon
                .Visible = False
                If (.Icon IsNot Nothing) Then
                    .Icon.Dispose()
                    .Icon = Nothing
                End If
                .Dispose()
            End With
            MyNotifyIcon = Nothing
            Torvozo.Internationalization.ResourceFileManager.MyInstance.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reports private bytes and managed heap size in megabytes, rounded to whole numbers; 52428800
    ''' bytes shows as 50. If reading either value throws, the exception message is returned
    ''' instead.
    ''' </summary>
    Friend Function GetMemInfo() As String
        Try
            Return String.Format("Memory={0:F0}MB GCMem={1:F0}MB", Process.GetCurrentProcess().PrivateMemorySize64 / (1024.0 * 1024.0), GC.GetTotalMemory(False) / (1024.0 * 1024.0))
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Collects the available updates of every driver that implements IFirmwareUpdatable, pairs
    ''' each update with its driver and opens the update form only when at least one exists. Drivers
    ''' that return Nothing add no updates.
    ''' </summary>
    Public Sub HandleFirmwareUpdate()

        Dim updates As New List(Of FirmwareUpdateWithDevice)

        For Each printer As GDevice.GPrinterDriver In _printers
            Dim update = TryCast(printer, GDevice.IFirmwareUpdatable)

            If update IsNot Nothing Then

                Dim firmwares = update.QueryFirmwareUpdates()

                If firmwares IsNot Nothing Then

                    For Each firmware As GFirmwareUpdate In firmwares
                        updates.Add(New FirmwareUpdateWithDevice(printer, firmware))
                    Next
                End If
            End If
        Next

        If updates.Count = 0 Then
            Return
        End If

        frmFirmwareUpdate.UpdateFirmwares(updates.ToArray(), TskStartMode = GDevice.GTskPrinting.StartModeEnum.AutoRun)
    End Sub

    ''' <summary>
    ''' A menu or config pause returns True without reading the pause file. Otherwise the file pause
    ''' is read on every call, and UpdateContext runs only when it changes, so the form is refreshed
    ''' only on transitions.
    ''' </summary>
    Public Function CheckTskPaused() As Boolean
        Dim bPausedByFileNow As Boolean

        If bPausedByConfig Or bPausedByMenu Then
            Return True
        Else
            'Print paused by file
            bPausedByFileNow = GDeviceGDevGlobal_definst.GDev.GetPausePrint()
            If bPausedByFileNow <> bPausedByFile Then
                bPausedByFile = bPausedByFileNow
                UpdateContext()
            End If
            Return bPausedByFile
        End If
    End Function

    ''' <summary>
    ''' Combines the three pause flags; the menu pause takes precedence in the mode shown on the
    ''' form.
    ''' </summary>
    Public Sub UpdateContext()
        Dim TskMode As TskModeEnum
        Dim bPaused As Boolean

        bPaused = bPausedByConfig Or bPausedByMenu Or bPausedByFile

        If bPaused Then
            If bPausedByMenu Then
                TskMode = TskModeEnum.PausedByMenu
            Else
                TskMode = TskModeEnum.PausedBySystem
            End If
        Else
            TskMode = TskModeEnum.Run
        End If
        frmPrinting.SetPause(TskMode)
    End Sub

    ''' <summary>
    ''' Repeats until NumberOfPrinted equals Quantity. WritePermission calls Edit; any other type
    ''' calls Cancel. For non-specimen requests, the INPROCESS copy is then polled every 250 ms with
    ''' DoEvents until it reaches Printed, ReadingUPID or WritingUPID, or reports PrinterInterrupted
    ''' or PrinterResume.
    ''' </summary>
    Public Sub RequestEdit(PrinterDriver As GPrinterDriver, Request As GRequest)
        Dim nbRetry As Integer
        Dim bOK As Boolean
        Dim RequestControl As GRequest
        Dim File As String
        Dim RequestError As String = ""

        RequestControl = New GRequest
        bOK = True
        Do Until Request.NumberOfPrinted = Request.Quantity
            RequestControl.Status = GDeclaration.ERequestStatus.InProgress
            ' Print
            Dim status As GDeclaration.ERequestStatus
            If Request.RequestType = GDeclaration.ERequestType.WritePermission Then
                status = PrinterDriver.Edit(Request, RequestError)
                ' These statuses mean Edit returned without a final result. The request is logged
                ' and forced to fully printed in INPROCESS, which also ends the outer loop after
                ' this pass.
                If status = GDeclaration.ERequestStatus.Open Or
                            status = GDeclaration.ERequestStatus.InProgress Or
                            status = GDeclaration.ERequestStatus.FinishedWrongStatus Or
                            status = GDeclaration.ERequestStatus.PrinterPrepare Then
                    GGDevice.TraceWithRequest(GBasicCS.TraceLevel.Error, "RequestEdit Error Wrong Status: " & status, Request)
                    Request.LogMessage = "GTSKPrinting.RequestEdit (1) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
                    status = GDeclaration.ERequestStatus.Printed
                    Request.Status = status
                    Request.NumberOfPrinted = Request.Quantity
                    bOK = Request.UpdateInProcess()
                End If
            Else
                status = PrinterDriver.Cancel(Request)
            End If

            ' Caches the status returned by the driver, or the forced Printed status, before any
            ' polling, so a later duplicate sees this pass's outcome.
            CacheData.AddToCache(Request)

            If Request.IsSpecimen = False Then
                nbRetry = 0
                Do Until status = GDeclaration.ERequestStatus.Printed Or
                                status = GDeclaration.ERequestStatus.ReadingUPID Or
                                status = GDeclaration.ERequestStatus.WritingUPID
                    bOK = GDeviceGDevGlobal_definst.GDev.FindRequestInProcess(Request.CashDeskCode, Request.Code, Request.LocalPrinterCode,
                                                    Request.DistantPrinterCode, RequestControl)

                    If bOK = False Then
                        nbRetry += 1
                        File = Request.GetFileName("PRINT\INPROCESS")
                        ' nbRetry is reset whenever the file is found, so only consecutive misses
                        ' count. Misses 1 to 3 are traced, and the 4th returns without updating
                        ' the request.
                        If nbRetry > 3 Then
                            Trace(GBasicCS.TraceLevel.Error, String.Format("RequestEdit: Request <{0}> not found - Aborting", File))
                            Return
                        Else
                            Trace(GBasicCS.TraceLevel.Error, String.Format("RequestEdit: Request <{0}> not found count={1}", File, nbRetry))
                        End If

                    Else
                        nbRetry = 0
                        'File found
                        status = RequestControl.Status
                        Select Case status
                            Case GDeclaration.ERequestStatus.PrinterInterrupted,
                                        GDeclaration.ERequestStatus.PrinterResume
                                ' Resume clears the serial number so the next pass does not reuse
                                ' it. Both statuses leave polling so the code below can handle
                                ' them.
                                If status = GDeclaration.ERequestStatus.PrinterResume Then
                                    Request.SerialNumber.Value = ""
                                End If
                                Exit Do
                        End Select
                    End If

                    GBasicGBGlobal_definst.GB.FSystem.Sleep(250)
                    System.Windows.Forms.Application.DoEvents()
                Loop

                ' While a UPID is being read or written, polling continues with no sleep. It ends
                ' once the INPROCESS copy reports FinishedWrongStatus; the request is then saved
                ' as Printed with that copy's serial number.
                Do While status = GDeclaration.ERequestStatus.ReadingUPID Or status = GDeclaration.ERequestStatus.WritingUPID
                    bOK = GDeviceGDevGlobal_definst.GDev.FindRequestInProcess(Request.CashDeskCode, Request.Code, Request.LocalPrinterCode,
                                                    Request.DistantPrinterCode, RequestControl)
                    If bOK = True Then
                        If RequestControl.Status = GDeclaration.ERequestStatus.FinishedWrongStatus Then
                            Request.LogMessage = "GTSKPrinting.RequestEdit (2) : " & RequestControl.NumberOfPrinted & "/" & RequestControl.Quantity & " (" & RequestControl.Status & " - " & RequestControl.StatusText & ")"
                            status = RequestControl.Status
                            Request.Status = GDeclaration.ERequestStatus.Printed
                            Request.SerialNumber.Value = RequestControl.SerialNumber.Value
                            Request.UpdateInProcess()
                            status = Request.Status
                        End If
                    End If
                Loop

                ' Interrupted completes the request as printed and deletes its INPROCESS copy
                ' instead of updating it.
                If status = GDeclaration.ERequestStatus.PrinterInterrupted Then
                    Request.NumberOfPrinted = Request.Quantity
                    Request.Status = GDeclaration.ERequestStatus.Printed
                    Request.DeleteInProcess()
                    Return
                End If
            Else
                ' Specimens skip polling; the count is set directly, so the loop ends after one
                ' pass.
                Request.NumberOfPrinted = Request.Quantity
            End If
            '******************************************************************************
            'Attention ici le quantity ne corespond pas forcement au nb de carte imprimer
            'par exemple carnet
            '******************************************************************************

            If Request.Quantity = Request.NumberOfPrinted And RequestControl.Status = GDeclaration.ERequestStatus.PrinterResume Then
                ' After a resume, once the counts match, the request is saved as Printed and the
                ' loop ends.
                Request.LogMessage = "GTSKPrinting.RequestEdit (3) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
                Request.Status = GDeclaration.ERequestStatus.Printed
                Request.UpdateInProcess()
                Exit Do
            End If
        Loop

        ' Appends the error text from the last Edit call when -save is active.
        If bSaveRequest Then
            Request.AddTraceData("Send:" & RequestError)
        End If
    End Sub

    ''' <summary>
    ''' Follows the RequestEdit pattern for drivers that implement IPrinterReadPermission. Others
    ''' are completed through NotImplemented.
    ''' </summary>
    Public Sub RequestGetSerialNumber(PrinterDriver As GPrinterDriver, Request As GRequest)
        Dim bOK As Boolean
        Dim ReadPermission As IPrinterReadPermission
        Dim RequestControl As GRequest

        ReadPermission = TryCast(PrinterDriver, IPrinterReadPermission)
        If ReadPermission Is Nothing Then
            NotImplemented(Request)
            Return
        End If

        RequestControl = New GRequest

        bOK = True
        Do Until Request.NumberOfPrinted = Request.Quantity
            RequestControl.Status = GDeclaration.ERequestStatus.InProgress
            ' Print
            bOK = ReadPermission.GetSerialNumber(Request)

            If Request.IsSpecimen = False Then
                ' A failed GetSerialNumber starts from PrintError, so polling always follows it.
                ' Polling stops on Printed or ReadingUPID, a missing file, an interruption or a
                ' resume.
                Dim status As GDeclaration.ERequestStatus = CType(IIf(bOK, Request.Status, GDeclaration.ERequestStatus.PrintError), GDeclaration.ERequestStatus)
                Do Until status = GDeclaration.ERequestStatus.Printed Or
                            status = GDeclaration.ERequestStatus.ReadingUPID
                    bOK = GDeviceGDevGlobal_definst.GDev.FindRequestInProcess(Request.CashDeskCode, Request.Code, Request.LocalPrinterCode,
                                                    Request.DistantPrinterCode, RequestControl)
                    status = RequestControl.Status
                    If Not bOK Or status = GDeclaration.ERequestStatus.PrinterInterrupted Or
                                status = GDeclaration.ERequestStatus.PrinterResume Then
                        Exit Do
                    Else
                        GBasicGBGlobal_definst.GB.FSystem.Sleep(250)
                    End If
                    System.Windows.Forms.Application.DoEvents()
                Loop

                ' Waits without sleeping until the INPROCESS copy reports FinishedWrongStatus.
                Do While status = GDeclaration.ERequestStatus.ReadingUPID
                    bOK = GDeviceGDevGlobal_definst.GDev.FindRequestInProcess(Request.CashDeskCode, Request.Code, Request.LocalPrinterCode,
                                                    Request.DistantPrinterCode, RequestControl)
                    If bOK = True Then
                        If RequestControl.Status = GDeclaration.ERequestStatus.FinishedWrongStatus Then
                            status = RequestControl.Status
                        End If
                    End If
                Loop

                ' Only an interruption forces the count; otherwise the outer loop calls
                ' GetSerialNumber again until the counts match or a resume ends it.
                If status = GDeclaration.ERequestStatus.PrinterInterrupted Then
                    Request.NumberOfPrinted = Request.Quantity
                End If
            Else
                Request.NumberOfPrinted = Request.Quantity
            End If

            If Request.Quantity = Request.NumberOfPrinted And RequestControl.Status = GDeclaration.ERequestStatus.PrinterResume Then
                Request.LogMessage = "GTSKPrinting.RequestGetSerialNumber (1) : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
                Request.Status = GDeclaration.ERequestStatus.Printed
                Request.UpdateInProcess()
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Completes a request as fully printed when the driver lacks the needed interface, so it is
    ''' not left pending in INPROCESS.
    ''' </summary>
    Private Sub NotImplemented(Request As GRequest)
        Request.Status = GDeclaration.ERequestStatus.Printed
        Request.NumberOfPrinted = Request.Quantity
        Request.UpdateInProcess()
    End Sub

    ''' <summary>
    ''' Clears the serial number and permission data before reading, so a failed read cannot report
    ''' stale values. A single read is followed by one INPROCESS update, with no polling.
    ''' </summary>
    Private Sub RequestReadPermission(PrinterDriver As GPrinterDriver, Request As GRequest)
        Dim ReadPermission As IPrinterReadPermission
        ReadPermission = TryCast(PrinterDriver, IPrinterReadPermission)
        If ReadPermission Is Nothing Then
            NotImplemented(Request)
        Else
            Request.SerialNumber.Value = ""
            Request.PermissionsRawData = Nothing
            Request.PermissionRental = Nothing
            ReadPermission.ReadPermission(Request)
            Request.UpdateInProcess()
        End If
    End Sub

    ''' <summary>
    ''' Hands the whole request to the driver; this routine writes nothing to INPROCESS unless the
    ''' driver lacks recycling.
    ''' </summary>
    Public Sub RequestRecycle(PrinterDriver As GPrinterDriver, Request As GRequest)
        Dim PrinterRecycle As IPrinterRecycle
        PrinterRecycle = TryCast(PrinterDriver, IPrinterRecycle)
        If PrinterRecycle Is Nothing Then
            NotImplemented(Request)
        Else
            PrinterRecycle.Recycle(Request)
        End If
    End Sub

    ''' <summary>
    ''' Hands the whole request to the driver when it supports rentals; otherwise the request is
    ''' completed through NotImplemented.
    ''' </summary>
    Public Sub RequestRentalRead(PrinterDriver As GPrinterDriver, Request As GRequest)
        Dim Rental As IPrinterRental
        Rental = TryCast(PrinterDriver, IPrinterRental)
        If Rental Is Nothing Then
            NotImplemented(Request)
        Else
            Rental.RentalRead(Request)
        End If
    End Sub

    ''' <summary>
    ''' Writes repeatedly until the counts match, polling every 250 ms until Printed or ReadingUPID.
    ''' A missing file, an interruption or a resume ends polling; only an interruption forces the
    ''' count to end the outer loop.
    ''' </summary>
    Public Sub RequestRentalWrite(PrinterDriver As GPrinterDriver, Request As GRequest)
        Dim Rental As IPrinterRental
        Dim bOK As Boolean
        Dim RequestControl As GRequest


        Rental = TryCast(PrinterDriver, IPrinterRental)
        If Rental Is Nothing Then
            NotImplemented(Request)
            Return
        End If

        RequestControl = New GRequest
        Do Until Request.NumberOfPrinted = Request.Quantity

            'Print
            Dim status As GDeclaration.ERequestStatus = Rental.RentalWrite(Request)

            Do Until status = GDeclaration.ERequestStatus.Printed Or
                            status = GDeclaration.ERequestStatus.ReadingUPID
                bOK = GDeviceGDevGlobal_definst.GDev.FindRequestInProcess(Request.CashDeskCode, Request.Code, Request.LocalPrinterCode,
                                                Request.DistantPrinterCode, RequestControl)
                status = RequestControl.Status
                If Not bOK Or status = GDeclaration.ERequestStatus.PrinterInterrupted Or
                            status = GDeclaration.ERequestStatus.PrinterResume Then
                    Exit Do
                Else
                    GBasicGBGlobal_definst.GB.FSystem.Sleep(250)
                End If
            Loop
            If status = GDeclaration.ERequestStatus.PrinterInterrupted Then
                Request.NumberOfPrinted = Request.Quantity
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Hands cash-load requests to a driver that implements IPrinterMonetic; otherwise they are
    ''' completed through NotImplemented.
    ''' </summary>
    Public Sub RequestTreatMonetic(PrinterDriver As GPrinterDriver, Request As GRequest)
        Dim PrinterMonetic As IPrinterMonetic

        PrinterMonetic = TryCast(PrinterDriver, IPrinterMonetic)
        If PrinterMonetic Is Nothing Then
            NotImplemented(Request)
        Else
            PrinterMonetic.TreatMonetic(Request)
        End If
    End Sub

    ''' <summary>
    ''' Runs once at startup, before any printer is loaded. Each INPROCESS request still in an
    ''' unfinished state is traced and saved as fully printed; requests in any other state are left
    ''' alone. Files that cannot be read as requests are deleted, and delete errors are ignored.
    ''' </summary>
    Private Sub CheckOldRequest()
        Dim requestFile As String
        Dim filePath As String
        Dim Request As GRequest

        filePath = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "PRINT\INPROCESS")
        Dim fileEntries As String() = IO.Directory.GetFiles(filePath)

        For Each f As String In fileEntries
            requestFile = f
            Request = New GRequest
            If GDeviceGDevGlobal_definst.GDev.FindRequest(requestFile, Request) = True Then
                Select Case Request.Status
                    Case GDeclaration.ERequestStatus.Open,
                                GDeclaration.ERequestStatus.InProgress,
                                GDeclaration.ERequestStatus.FinishedWrongStatus,
                                GDeclaration.ERequestStatus.PrinterPrepare,
                                GDeclaration.ERequestStatus.PrinterInterrupted,
                                GDeclaration.ERequestStatus.PrinterResume
                    Case Else
                        Continue For
                End Select
                GDevice.GGDevice.TraceWithRequest(GBasicCS.TraceLevel.Error, "CheckOldRequest Terminate Request " & Request.BuildFileName() & " (" & Request.Status & ") - " & Request.NumberOfPrinted & "/" & Request.Quantity & " <" & Request.StatusText & ">", Request)
                Request.Status = GDeclaration.ERequestStatus.Printed
                Request.NumberOfPrinted = Request.Quantity
                Request.UpdateInProcess()
            Else
                Try
                    IO.File.Delete(requestFile)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first loaded driver whose printer has this local code, or Nothing, which
    ''' TreatRequest reports as PrinterUnavailable.
    ''' </summary>
    Public Function GetPrinter(localPrinterCode As Short) As GPrinterDriver
        For Each printer As GPrinterDriver In _printers
            If printer.Printer.LocalPrinterCode = localPrinterCode Then
                Return printer
            End If
        Next
        Return Nothing
    End Function

End Module
