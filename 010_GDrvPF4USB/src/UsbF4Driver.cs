/*
 * Drives a ticket printer over a native USB link or over a serial link through a canalbox, turning
 * print requests into a text command stream. Init chooses the transport from Printer.Param and
 * hooks Connected, which polls the printer status and then sends the setup commands. Edit and
 * Cancel both run Edit_, which checks the status first. For each ticket it then collects
 * backgrounds, an optional access-control barcode and the fields into _buffer, sends that buffer
 * in one call and polls GetStatus until the printer reports ready or 5 s pass. Text and photos are
 * turned into bitmaps and sent as prbuf run-length data made by PrbufConverter. All positions are
 * in millimetres, shifted by Printer.dx/dy and multiplied by 8 points per mm.
 */
using System;
using System.Threading;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using GBasic;
using GSDControl;
using GBasicCS;
using GDevice;
using GDeclaration = GDevice.GDeclaration;

namespace GDrvPF4USB {
    /// <summary>
    /// Each instance owns one transport and one pending command buffer, so building and sending a
    /// ticket must not interleave with another ticket on the same instance.
    /// </summary>
    public class UsbF4Driver : GPrinterDriver {
        /// <summary>
        /// Factor from millimetres to printer points used for every position and size; for example,
        /// 12 mm becomes 96 points.
        /// </summary>
        internal const int PointsPerMillimetre = 8;
        /// <summary>
        /// Transport set by Init, either USBComm or SerialComm; Init must succeed before any
        /// status, send or purge call uses it.
        /// </summary>
        internal CommInterface _comm;
        internal GDeclaration.EConnectType _connectType;
        /// <summary>
        /// Batch flag from Init; Edit_ uses it to decide whether NumberOfPrinted is counted before
        /// or after the end-of-print wait.
        /// </summary>
        private bool _bBatch;
        /// <summary>
        /// Static, so one flag is shared by every driver instance in the process; while set, a
        /// nested Connected call returns at once and GetStatus logs unparsable replies at Debug
        /// instead of Error.
        /// </summary>
        private static bool _bInsideConnected;
        /// <summary>
        /// Bytes of the ticket being built; null means empty. It is cleared before each ticket and
        /// after each successful SendBuffer, and kept when a send fails.
        /// </summary>
        private byte[] _buffer;
        private PrintContext _printContext = new PrintContext(0, 0, 8); // 8 points per mm 

        /// <summary>
        /// Printer-side channel name, "usb1:" for native USB and "uart1:" for every other
        /// connection type.
        /// </summary>
        internal string PrinterCommChannel {
            get { return _connectType == GDeclaration.EConnectType.NativeUSB ? "usb1:" : "uart1:"; }
        }

        public UsbF4Driver(GPrinter printer)
            : base(printer) {
        }

        /// <summary>
        /// Runs when the transport raises Connected: it polls the status until the printer settles,
        /// then always sends the setup commands through InitPrinter.
        /// </summary>
        private void Connected() {
            if (_bInsideConnected) return;
            _bInsideConnected = true;

            GGlobal.Trace(TraceLevel.Information, "Connected: try to setup the printer");

            // Native USB polls at least jmax+1 = 11 times and at most 20 times; through a canalbox
            // it polls 3 to 5 times. Extra polls happen only while the status stays PrinterError.
            int jmax = 10;
            int kmax = 20;
            if (_connectType == GDeclaration.EConnectType.ThroughCanalbox) {
                jmax = 2;
                kmax = 5;
            }

            for (int k = 0; k < kmax; k++) {
                int printerStatus;
                var status = GetStatus(out printerStatus);
                // No reply or a failed send ends the polling at once, since repeating it would
                // only add more 500 ms timeouts.
                if (status == GDeclaration.ERequestStatus.PrinterUnknown || status == GDeclaration.ERequestStatus.TimeOutPrinterNotReady) break;
                if (status != GDeclaration.ERequestStatus.PrinterError && k >= jmax) break;
            }
            // InitPrinter runs whatever the last status was; the flag is cleared only after it, so
            // GetStatus logging stays at Debug for the whole sequence.
            InitPrinter();
            _bInsideConnected = false;
        }

        /// <summary>
        /// Sends each command immediately with SendCommand, bypassing _buffer, and ignores the
        /// results, so a failed command is only traced.
        /// </summary>
        private void InitPrinter() {
            GGlobal.Trace(TraceLevel.Information, "InitPrinter");
            SendCommand("input ON");
            SendCommand("sysvar(18)=0");                // evite de mettre a la ligne lors d'un retour (apres accusé de réception)
            SendCommand("nasc -2");

            // The serial flow-control setup is sent only for the canalbox link; native USB gets
            // just the three common commands.
            if (_connectType == GDeclaration.EConnectType.ThroughCanalbox) {
                // IMPORTANT : forcer le mode RTS/CTS en liaison serie pour s'assurer des accès simultanés en cas de communication avec une canalbox
                SendSetupCommand("SER-COM,UART1,NEW LINE,LF");
                SendSetupCommand("SER-COM,UART1,FLOWCONTROL,RTS/CTS,ENABLE");
                SendSetupCommand("SER-COM,UART1,FLOWCONTROL,ENQ/ACK,DISABLE");
                SendSetupCommand("SER-COM,UART1,FLOWCONTROL,XON/XOFF,DATA TO HOST,DISABLE");
                SendSetupCommand("SER-COM,UART1,FLOWCONTROL,XON/XOFF,DATA FROM HOST,DISABLE");
                SendSetupCommand("SER-COM,UART1,REC BUF,55000"); //accusé reception des tickets, une ligne chaine 11 caractères x8x10=880
            }
        }

        /// <summary>
        /// Initialises the global services and then builds the transport from Printer.Param; it
        /// returns false on the first failure, and only the language-file and bad-parameter cases
        /// fill errorMsg.
        /// </summary>
        public override bool Init(bool bBatch, ref string errorMsg) {
            _bBatch = bBatch;

            if (!GGlobal.GDev.Init()) return false;
            if (!GGlobal.DataCache.Init()) return false;

            if (!GGlobal.MMessage.Init(Path.Combine(GGlobal.Settings.G7Path, @"Message\GMGDrvPF4USB.mdb"))) {
                errorMsg = GGBasic.MessageForInit(GGBasic.EInitMessages.LanguageFileNotInstalled);
                return false;
            }

            // The "usb" prefix test ignores case, and any other value is treated as
            // "port,settings" for a serial canalbox.
            if (Printer.Param.StartsWith("usb", StringComparison.OrdinalIgnoreCase)) {
                string serialNumber = null;
                try {
                    // "usb,ABC" gives serial number "ABC"; a bare "usb" makes Substring throw,
                    // which is swallowed, and the serial number stays null.
                    serialNumber = Printer.Param.Substring("usb,".Length);
                }
                catch {}
                _comm = new USBComm(Printer.PrinterType.VendorId, Printer.PrinterType.ProductId, serialNumber);
                _connectType = GDeclaration.EConnectType.NativeUSB;
            }
            else {
                // Un canalbox
                try {
                    // Splits at the first comma: "COM3,rest" gives port "COM3" and settings
                    // "rest". Without a comma, Substring(0, -1) throws, the error is traced and
                    // Init returns false.
                    int index = Printer.Param.IndexOf(',');
                    string portName = Printer.Param.Substring(0, index);
                    string serialPortSettings = Printer.Param.Substring(index + 1);
                    var gSerialPortSettings = new GSerialPortSettings(serialPortSettings);
                    _comm = new SerialComm(portName, gSerialPortSettings);
                    _connectType = GDeclaration.EConnectType.ThroughCanalbox;
                }
                catch (Exception ex) {
                    GGlobal.Trace(TraceLevel.Error, "Invalid Printer.Param string <" + Printer.Param + ">");
                    errorMsg = ex.Message;
                    return false;
                }
            }

            // Subscribed only after a transport was created, so Connected never runs with a null
            // _comm.
            _comm.Connected += Connected;
            return true;
        }

        /// <summary>
        /// Releases the transport if Init created one; nothing else is freed.
        /// </summary>
        public override void Dispose() {
            if (_comm != null) _comm.Dispose();
        }

        /// <summary>
        /// Shows the test dialog modally, blocking until it closes, then resends the setup
        /// commands; it always returns true.
        /// </summary>
        public override bool ConfigureAndTest() {
            var frm = new frmTest(this);
            frm.ShowDialog();

            InitPrinter();
            return true;
        }

        /// <summary>
        /// Public status query that drops the raw status number.
        /// </summary>
        public override GDeclaration.ERequestStatus GetStatus() {
            int printerStatus;
            return GetStatus(out printerStatus);
        }

        /// <summary>
        /// Sends "?prstat", reads one reply and maps it to a request status. The raw number goes to
        /// status, or -1 when there was no reply or the send failed.
        /// </summary>
        private GDeclaration.ERequestStatus GetStatus(out int status) {
            status = -1;
            int nCount = 0;
            while (true) {
                // Drops unread bytes first so an earlier reply is not parsed as the answer to this
                // query.
                _comm.Purge();
                if (!SendCommand("?prstat")) return GDeclaration.ERequestStatus.PrinterUnknown;
                var timeoutMs = 500;

                #region Read available bytes
                // A single read with a 500 ms timeout; a null or empty result counts as the
                // printer not answering.
                var statusResponseBytes = _comm.ReadData(timeoutMs);
                if (statusResponseBytes == null || statusResponseBytes.Length == 0) {
                    return GDeclaration.ERequestStatus.TimeOutPrinterNotReady;
                }
                #endregion Read available bytes
                #region Analyze content
                var statusResponse = System.Text.Encoding.ASCII.GetString(statusResponseBytes);

                // The whole reply must be one integer. int.TryParse accepts leading and trailing
                // white space, including a trailing carriage return, but any other text gives
                // PrinterError.
                if (!int.TryParse(statusResponse, out status)) {
                    TraceLevel level = _bInsideConnected ? TraceLevel.Debug : TraceLevel.Error;
                    GGlobal.Trace(level, @"GetStatus: receive error <{0}>", statusResponse);
                    // on sort d'ici après avoir lu la réponse pour éviter que le message responce n'apparaisse pour la prochaine requete suivante de getstatus
                    return GDeclaration.ERequestStatus.PrinterError;
                }

                // Bits are tested in this fixed order, so the first match wins; for example, raw
                // 36 (32+4) reports PrinterOutOfInk, not out of paper.
                if ((status & 1) != 0)   // close cover
					return GDeclaration.ERequestStatus.CoverOpen;
				
                if ((status & 32) != 0)  // out of ink
					return GDeclaration.ERequestStatus.PrinterOutOfInk;

                if ((status & 8) != 0)   // paper jam
					return GDeclaration.ERequestStatus.CorrectPaperJamm;

                if ((status & 128) != 0) // pause printing
					return GDeclaration.ERequestStatus.PrintingPaused;

                // Out of paper is asked again up to 3 more times, 50 ms apart. If the bit is still
                // set after that, PrinterError is returned.
                if ((status & 4) != 0) { // out of paper, j'insiste et retente
                    GGlobal.Trace(TraceLevel.Information, @"GetStatus: Out of paper Status={0} nCount={1}", status, nCount);
                    // With nCount at 0..2 it waits and asks again, so out of paper is queried 4
                    // times in all before PrinterError is returned.
                    if (nCount < 3) {
                        Thread.Sleep(50);
                        ++nCount;
                        continue;
                    }
                    return GDeclaration.ERequestStatus.PrinterError;
                }
                // Only bits 1, 4, 8, 32 and 128 are checked; a value with none of them set, such
                // as 0 or 2, counts as ready.
                return GDeclaration.ERequestStatus.PrinterReady;
                #endregion Analyze content
            }
        }

        /// <summary>
        /// Public entry for printing. Any exception is turned into EditError on the request with
        /// its message, and StringToPrint is not used.
        /// </summary>
        public override GDeclaration.ERequestStatus Edit(GRequest request, ref string StringToPrint) {
            try {
                return Edit_(request, false);
            }
            catch (Exception x) {
                GGlobal.Trace(TraceLevel.Error, "Error Edit: " + x.ToString());
                request.Status = GDeclaration.ERequestStatus.EditError;
                request.StatusText = x.Message;
                request.UpdateInProcess();
                return request.Status;
            }
        }

        /// <summary>
        /// Prints the tickets the request still owes, one ticket per buffer and per send.
        /// bCancellation only skips the access-control barcode.
        /// </summary>
        private GDeclaration.ERequestStatus Edit_(GRequest request, bool bCancellation) {
            #region Get Printer status
            int printerStatus;
            request.Status = GetStatus(out printerStatus);
            GGlobal.Trace(TraceLevel.Information, "Edit - Initial Status: {0} (raw={1})", request.Status, printerStatus);
            // Nothing is printed unless the first status is PrinterReady; the request takes that
            // status and the call returns.
            if (request.Status != GDeclaration.ERequestStatus.PrinterReady) {
                request.UpdateInProcess();
                return request.Status;
            }
            #endregion

            request.Status = GDeclaration.ERequestStatus.Busy;
            request.UpdateInProcess();

            // Resumes after the tickets already printed; for example, with Quantity 3 and
            // NumberOfPrinted 1, tickets 2 and 3 are printed.
            for (int n = request.NumberOfPrinted + 1; n <= request.Quantity; n++) {
                ClearSendBuffer();

                PrepareEdit();

                EditBackgrounds(request);
                if (!bCancellation) {
                    // Stops all remaining tickets when there are not enough tickets to print; the
                    // request then keeps Busy unless the count already equals Quantity.
                    if (!EditAccessControlBarCode(request)) break;
                }
                EditFields(request);

                // cut 1 cuts every ticket, cut 0 cuts only when the request ends a batch, and any
                // other value never cuts.
                if (Printer.cut == 1 || (Printer.cut == 0 && request.EndBatch))
					WriteStringBuffer("cut 0 on");
				else
					WriteStringBuffer("cut off");

                WriteStringBuffer("pf");

                // A failed send stops the loop with PrinterUnknown; the ticket is not counted in
                // either mode.
                if (!SendBuffer()) {
                    request.Status = GDeclaration.ERequestStatus.PrinterUnknown;
                    break;
                }

                // In non-batch mode the ticket counts as printed as soon as it is sent, before the
                // printer confirms it.
                if (!_bBatch)
					request.NumberOfPrinted++; // si nouveau mode en standard, on le fait maintenant

                #region Attente fin impression
                // Starts at -2 so the first status read is always traced; later reads are traced
                // only when the raw value changes.
                int lastPrinterStatus = -2;
                var dateStart = DateTime.Now;
                do {
                    printerStatus = -2;
                    Thread.Sleep(50);
                    var dateNow = DateTime.Now;
                    TimeSpan delay = dateNow.Subtract(dateStart);
                    double ms = delay.TotalMilliseconds;
                    // After 5000 ms without a ready status the ticket ends with
                    // TimeOutPrinterNotReady. printerStatus was just reset to -2, so that is what
                    // the trace shows.
                    if (ms > 5000) { // time out printer not ready
                        GGlobal.Trace(TraceLevel.Error, "Edit - {0,4:F0} ms: Time out printer not ready (raw={1})", ms, printerStatus);
                        request.Status = GDeclaration.ERequestStatus.TimeOutPrinterNotReady;
                        break;
                    }
                    var status = GetStatus(out printerStatus);
                    if (printerStatus != lastPrinterStatus) {
                        GGlobal.Trace(TraceLevel.Information, "Edit - {0,4:F0} ms: status={1} (raw={2})", ms, status, printerStatus);
                        lastPrinterStatus = printerStatus;
                    }
                    // Ready is accepted only after 100 ms, so a ready reply given before the
                    // printer has started the ticket does not end the wait.
                    if (status == GDeclaration.ERequestStatus.PrinterReady && ms > 100) { // certainement arrivé. la durée des ms est pour tous les cas car il y a certainement un decodage pour les etat merdoum
                        GGlobal.Trace(TraceLevel.Information, "Edit - {0,4:F0} ms: Printing successful (raw={1})", ms, printerStatus);
                        request.Status = GDeclaration.ERequestStatus.PrinterReady; // transmettre le statut imprimante pour forcer le status dans le request.
                        break;
                    }
                } while (true);
                #endregion

                // Any status other than ready, such as a timeout or a cover, ink or paper state,
                // stops the remaining tickets.
                if (request.Status != GDeclaration.ERequestStatus.PrinterReady) break;

                if (_bBatch) request.NumberOfPrinted++;	// avant en standard
            }

            // Whenever the count reaches Quantity the final status is set to PrinterReady,
            // whatever status the last wait left.
            if (request.NumberOfPrinted == request.Quantity)
                request.Status = GDeclaration.ERequestStatus.PrinterReady;

            request.UpdateInProcess();
            return request.Status;
        }

        /// <summary>
        /// Adds every background of the request, in the order the request returns them, before any
        /// field, so fields print over them.
        /// </summary>
        private void EditBackgrounds(GRequest request) {
            var background = new GRBackground();
            bool bInfo = request.FindFirstBackground(ref background);
            while (bInfo) {
                EditBackground(background.BackgroundCode);
                bInfo = request.FindNextBackground(ref background);
            }
        }

        /// <summary>
        /// Places a background stored on the printer at the origin. A PF4 uses image suffix .1 with
        /// an 1/dir 1, and every other type uses .2 with an 7/dir 4.
        /// </summary>
        private void EditBackground(string code) {
            if (Printer.PrinterType.Code == GDeclaration.EPrinterType.PF4) {
                WriteStringBuffer("an 1");
                WriteStringBuffer("dir 1");
                WritePositionBuffer(0, 0);
                WriteStringBuffer("primage \"{0}.1\"", code);
            } else {
                WriteStringBuffer("an 7");
                WriteStringBuffer("dir 4");
                WritePositionBuffer(0, 0);
                WriteStringBuffer("primage \"{0}.2\"", code);
            }
        }

        /// <summary>
        /// Maps the field angle to printer anchor and direction codes, with any angle other than
        /// 90, 180 or 270 treated as horizontal; for example, 270 gives an 1, dir 1 and image
        /// "name.1".
        /// </summary>
        private void EditLoadedPictureField(GRField field) {
            int dir;
            int an;
            switch (field.WritingDirection) { // direction de la graphie d ecriture du message
                case 90: // vertical
                    dir = 3; // vers la droite
                    an = 9;
                    break;
                case 180: // inverse
                    dir = 2; // vers le bas
                    an = 3;
                    break;
                case 270: // vertical
                    dir = 1; // vers la gauche
                    an = 1;
                    break;
                default: // horizontal
                    an = 7;
                    dir = 4;
                    break;
            }

            // Images named ".2" are used for dir 2 and 4, that is 180° and horizontal, and ".1"
            // for 90° and 270°.
            int bmpIndex = dir == 2 || dir == 4 ? 2 : 1;
            WriteStringBuffer("an {0}", an);
            WriteStringBuffer("dir {0}", dir);
            WritePositionBuffer(field.XPos, field.YPos);
            WriteStringBuffer("primage \"{0}.{1}\"", field.Info, bmpIndex);
        }

        /// <summary>
        /// Prints a photo file from PRINT\PHOTO, adding ".JPG" when the name has no dot. It does
        /// nothing when the file is missing or cannot be converted, and it is converted to a
        /// temporary BMP scaled to the field size and rotated by the field angle.
        /// </summary>
        private void EditPictureField(GRField field) {
            string file = field.Info;
            if (file.IndexOf(".") < 0) file += ".JPG";
            file = Path.Combine(GGlobal.Settings.GLocalPath, @"PRINT\PHOTO\" + file);
            if (!File.Exists(file)) return;

            int nPointWidth;
            int nPointHeight;
            // Both dimensions must be non-zero to use the field size (20×10 mm gives 160×80
            // points); otherwise the printer type's default picture size is used.
            if (field.XDim != 0 && field.YDim != 0) {
                nPointWidth = field.XDim * PointsPerMillimetre;
                nPointHeight = field.YDim * PointsPerMillimetre;
            }
            else {
                nPointWidth = Printer.PrinterType.PictureWidth;
                nPointHeight = Printer.PrinterType.PictureHeight;
            }
            int dir = field.WritingDirection;
            string iname = Path.Combine(GGlobal.Settings.FSystem.GetTempDir(), field.Info + ".BMP");
            if (!GGBasic.ConvertPicture(file, iname, GBasic.GDeclaration.EPictureFormat.Bmp, nPointWidth, nPointHeight, dir)) {
                GGlobal.Trace(TraceLevel.Error, "Error ConvertPicture <{0}> to {1}", file, iname);
                return;
            }

            // Position includes the printer offsets: XPos 10 with dx 2 gives (10+2)*8 = 96 points.
            int lx = (field.XPos + Printer.dx) * PointsPerMillimetre;
            int ly = (field.YPos + Printer.dy) * PointsPerMillimetre;
            try {
                var bitmap = BWBitmap.CreateFromImageFile(iname, 0);
                PrintPicture(lx, ly, bitmap);
            }
            catch (Exception x) {
                GGlobal.Trace(TraceLevel.Error, "Error printing image <" + iname + "> : " + x.Message);
            }
            // The temporary BMP is removed even if printing it failed, and a failed delete is
            // ignored.
            try { File.Delete(iname); }
            catch {}
        }

        /// <summary>
        /// Adds each field in request order according to its type; types not listed, such as
        /// access-control data, add nothing.
        /// </summary>
        private void EditFields(GRequest request) {
            var field = new GRField();
            var bInfo = request.FindFirstField(ref field);
            while (bInfo) {
                switch (field.FieldType) {
                    case GDeclaration.EFieldType.Text:
                    case GDeclaration.EFieldType.PaymentMethod:
                        EditTextField(field);
                        break;
                    case GDeclaration.EFieldType.BarCode:
                        EditBarCodeField(field);
                        break;
                    case GDeclaration.EFieldType.PrintingTime: // pas au seconde près. je mets DateTime.Now m pour matcher le message envoyé par gpf160
                        // je le fais mainteant ici et pas dans le *gsideal.cpp, pour librer la requete le plus rapidement possible (lors du traitement event serveur)
                        // et aussi on evite la serialisation de date qui casse toute les valeurs probablement lié a la culture de langage. idem pour le package
                        field.Info = DateTime.Now.ToString("G"); // stocker la date en chaine formaté Generale
                        EditTextField(field);
                        break;
                    case GDeclaration.EFieldType.SerialNumber:
                    case GDeclaration.EFieldType.SerialNumberLuhnKey2Of5:
                    case GDeclaration.EFieldType.SerialNumberMDKL2Of5:
                    case GDeclaration.EFieldType.SerialNumber3_7:
                    case GDeclaration.EFieldType.SerialNumberMPLRandomKey:
                        EditSerialNumber(request, field);
                        break;
                    case GDeclaration.EFieldType.LoadedPicture:
                        EditLoadedPictureField(field);
                        break;
                    case GDeclaration.EFieldType.PictureOld:
                        EditPictureField(field);
                        break;
                    case GDeclaration.EFieldType.Logo:
                        // A logo with an empty Info is skipped; PictureOld goes to
                        // EditPictureField even when Info is empty.
                        if (field.Info != "") EditPictureField(field);
                        break;

                    case GDeclaration.EFieldType.PermissionSerialNumber:
                        EditUpidField(request, field);
                        break;

                    default:
                        break;
                }
                bInfo = request.FindNextField(ref field);
            }
        }

        // Access Control Module: returns false if there were not enough tickets to print
        private bool EditAccessControlBarCode(GRequest request) {
            // Without an access-control module every ticket may print.
            if (GAccessControl.CurrentAccessControl == null) return true;

            var barcodePermissions = GAccessControl.CurrentAccessControl.CreateBarcodePermissions(request);

            switch (barcodePermissions.Status) {
                case CreateBarcodePermissionsStatusEnum.NotEnoughTicketsToPrint:
                    return false;

                case CreateBarcodePermissionsStatusEnum.NoPermissionBarCode:
                    return true;

                // Any unlisted status is handled like available print data, so the barcode is
                // printed.
                case CreateBarcodePermissionsStatusEnum.BarCodePrintDataAvailable:
                default:
                    EditBarCodeField(barcodePermissions.BarcodePrintData);
                    if (!string.IsNullOrEmpty(barcodePermissions.HumanReadableInformation)) {
                        EditReadableBC(barcodePermissions.HumanReadableInformation, barcodePermissions.BarcodePrintData.XPos,
                            barcodePermissions.BarcodePrintData.YPos, barcodePermissions.BarcodePrintData.WritingDirection);
                    }
                    return true;
            }
        }

        /// <summary>
        /// Prints human-readable barcode text as a 2×2 text field moved 3 mm sideways from the
        /// barcode, across its writing direction; for example, left-to-right moves y from 20 to 17.
        /// Other directions are not moved.
        /// </summary>
        private void EditReadableBC(string text, int x, int y, int dir) {
            var direction = (GDeclaration.EFieldWritingDirection)dir;
            switch (direction) {
                case GDeclaration.EFieldWritingDirection.Options_Top_To_Bottom:
                    x += 3;
                    break;
                case GDeclaration.EFieldWritingDirection.Options_Bottom_To_Top:
                    x -= 3;
                    break;
                case GDeclaration.EFieldWritingDirection.Options_Left_To_Right:
                    y -= 3;
                    break;
                case GDeclaration.EFieldWritingDirection.Options_Right_To_Left:
                    y += 3;
                    break;
            }
            // Coordinates and direction are cast to short, so values outside the short range wrap.
            GRField f = new GRField();
            f.FieldType = GDeclaration.EFieldType.Text;
            f.Info = text;
            f.XPos = (short)x;
            f.YPos = (short)y;
            f.XDim = (short)2;
            f.YDim = (short)2;
            f.WritingDirection = (short)dir;
            EditTextField(f);
        }

        /// <summary>
        /// Prints a serial number or one dash-separated part of it, depending on the field type; if
        /// no number turns up within 5 s, an empty value is formatted.
        /// </summary>
        private void EditSerialNumber(GRequest request, GRField field) {
            #region Tente de retrouver le numéro de série dans le cache de StartProcessRequest*

            // A specimen prints the field's own Info and prints nothing when Info is empty.
            if (request.IsSpecimen) {
                if (string.IsNullOrEmpty(field.Info)) return;
                request.SerialNumber.Value = field.Info;
            }
            // Polls the in-process request every 250 ms for up to 5 s, stopping as soon as a
            // serial number appears.
            if (string.IsNullOrEmpty(request.SerialNumber.Value)) {
                DateTime now = DateTime.Now;
                while (DateTime.Now.Subtract(now).TotalMilliseconds < 5000) {
                    var requestResult = new GRequest();
                    if (GGlobal.GDev.FindRequestInProcess(ref request.CashDeskCode, ref request.Code, ref request.LocalPrinterCode, ref request.DistantPrinterCode, ref requestResult)) {
                        if (!string.IsNullOrEmpty(requestResult.SerialNumber.Value)) {
                            request.SerialNumber.Value = requestResult.SerialNumber.Value;
                            break;
                        }
                    }
                    Thread.Sleep(250);
                }
            }
            #endregion Tente de retrouver le numéro de série dans le cache de StartProcessRequest*
            // When the formatted number has exactly three parts "A-B-C": MDKL2Of5 keeps "A",
            // LuhnKey2Of5 "B", MPLRandomKey "C" and 3_7 "A-B". With any other count the whole
            // string is printed.
            field.Info = GGBasic.FormatSerialNumberWithLuhnKey(request.SerialNumber.Value, false);
            string[] ss;
            switch (field.FieldType) {
                case GDeclaration.EFieldType.SerialNumberMDKL2Of5:
                    ss = field.Info.Split('-');
                    if (ss.Length == 3) {
                        field.Info = ss[0];
                    }
                    break;
                case GDeclaration.EFieldType.SerialNumberMPLRandomKey:
                    ss = field.Info.Split('-');
                    if (ss.Length == 3) {
                        field.Info = ss[2];
                    }
                    break;
                case GDeclaration.EFieldType.SerialNumberLuhnKey2Of5:
                    ss = field.Info.Split('-');
                    if (ss.Length == 3) {
                        field.Info = ss[1];
                    }
                    break;
                case GDeclaration.EFieldType.SerialNumber3_7:
                    ss = field.Info.Split('-');
                    if (ss.Length == 3) {
                        field.Info = ss[0] + "-" + ss[1];
                    }
                    break;
                case GDeclaration.EFieldType.SerialNumber:
                    break;
            }
            EditTextField(field);
        }

        // in case of UPID is updated from GSD server (Access Control Module)
        private void EditUpidField(GRequest request, GRField field) {
            if (request.RTicketsCodes == null) request.RTicketsCodes = new GCollectionGRTicketCode();
            if (request.RTicketsCodes.Count == 0) request.RTicketsCodes.Add(new GRTicketCode(), "", null, null);

            if (request.IsSpecimen) {
                if (string.IsNullOrEmpty(field.Info)) return;
                request.RTicketsCodes[1].PermissionSerialNumber = field.Info;
            }
            // Same 5 s wait at 250 ms steps as EditSerialNumber, copying the number from the
            // in-process request once it is set.
            if (string.IsNullOrEmpty(request.RTicketsCodes[1].PermissionSerialNumber)) {
                DateTime now = DateTime.Now;
                while (DateTime.Now.Subtract(now).TotalMilliseconds < 5000) {
                    var requestResult = new GRequest();
                    if (GGlobal.GDev.FindRequestInProcess(ref request.CashDeskCode, ref request.Code, ref request.LocalPrinterCode, ref request.DistantPrinterCode, ref requestResult)) {
                        if (!string.IsNullOrEmpty(requestResult.RTicketsCodes[1].PermissionSerialNumber)) {
                            request.RTicketsCodes[1].PermissionSerialNumber = requestResult.RTicketsCodes[1].PermissionSerialNumber;
                            break;
                        }
                    }
                    Thread.Sleep(250);
                }
            }
            field.Info = request.RTicketsCodes[1].PermissionSerialNumber;
            EditTextField(field);
        }

        /// <summary>
        /// Positions the bitmap, with the y coordinate sent first, then sends "prbuf" with the byte
        /// count followed by the raw run-length bytes.
        /// </summary>
        private void PrintPicture(int x, int y, BWBitmap bitmap) {
            WriteStringBuffer("pp {0},{1}", y, x);
            var pixels = PrbufConverter.Convert(bitmap);
            WriteStringBuffer("prbuf {0}", pixels.Length);
            WriteBinaryBuffer(pixels);
        }

        /// <summary>
        /// Text is rendered to a bitmap by _printContext and sent as a picture; empty text or a
        /// null render result adds nothing.
        /// </summary>
        private void EditTextField(GRField field) {
            if (string.IsNullOrEmpty(field.Info)) return;

            var param = field.MakePrintTextParam();
            // The printer offsets are added in millimetres here, and the print context gives the
            // final location used as-is.
            var point = field.Location + new SizeF(Printer.dx, Printer.dy);

            var answer = _printContext.PrintText(field.Info, point, param);
            if (answer == null) return;

            var bitmap = new BWBitmap(answer.bmp, answer.Rotation);
            PrintPicture(answer.Location.X, answer.Location.Y, bitmap);
        }

        /// <summary>
        /// Sends the y coordinate first: xpos 5 and ypos 10 with zero offsets give "pp 80,40".
        /// </summary>
        private void WritePositionBuffer(int xpos, int ypos) {
            WriteStringBuffer("pp {0},{1}", (ypos + Printer.dy) * PointsPerMillimetre, (xpos + Printer.dx) * PointsPerMillimetre);
        }

        /// <summary>
        /// Maps the writing-direction option to the printer dir code; any unknown value gives 1,
        /// the same as bottom-to-top.
        /// </summary>
        private int GetPrinterDirection(GDeclaration.EFieldWritingDirection dir) {
            switch (dir) {
                case GDeclaration.EFieldWritingDirection.Options_Top_To_Bottom: return 3;
                case GDeclaration.EFieldWritingDirection.Options_Bottom_To_Top: return 1;
                case GDeclaration.EFieldWritingDirection.Options_Left_To_Right: return 2;
                case GDeclaration.EFieldWritingDirection.Options_Right_To_Left: return 4;
                default: return 1;
            }
        }

        /// <summary>
        /// Prints a barcode whose height is YDim millimetres in points. Unknown formats fall back
        /// to INT2OF5 and empty data adds nothing.
        /// </summary>
        private void EditBarCodeField(GRField field) {
            if (string.IsNullOrEmpty(field.Info)) return;

            string format;
            switch ((GDeclaration.EBarCodeFormat)field.Format) {
                case GDeclaration.EBarCodeFormat.CODE128: format = "CODE128"; break;
                case GDeclaration.EBarCodeFormat.Industrial2of5: format = "C2OF5IND"; break;
                case GDeclaration.EBarCodeFormat.Interleaved2of5: format = "INT2OF5"; break;
                case GDeclaration.EBarCodeFormat.Code39: format = "CODE39"; break;
                case GDeclaration.EBarCodeFormat.Ean128: format = "EAN128"; break;
                case GDeclaration.EBarCodeFormat.EAN13: format = "EAN13"; break;
                case GDeclaration.EBarCodeFormat.EAN8: format = "EAN8"; break;
                case GDeclaration.EBarCodeFormat.UPCA: format = "UPCA"; break;
                case GDeclaration.EBarCodeFormat.UPCE: format = "UPCE"; break;
                default: format = "INT2OF5"; break;
            }
            WriteStringBuffer("an 1");
            WriteStringBuffer("dir {0}", GetPrinterDirection((GDeclaration.EFieldWritingDirection)field.WritingDirection));
            WriteStringBuffer("barset \"{0}\",5,2,1,{1}", format, field.YDim * PointsPerMillimetre); // le ratio chiffre pour laser a eté trouvé experimentalement. je pense que le rayon du laser est environ 3 mil, donc petit carr 3*3 mil et non 1*5 mil
            // The printer's own text under the barcode is turned off; legend text is only added as
            // a rendered text field when the style flag is set.
            WriteStringBuffer("barfont OFF");
            WritePositionBuffer(field.XPos, field.YPos);
            WriteStringBuffer("pb \"{0}\"", field.Info);

            if ((field.Style & (int)GDeclaration.EFieldStyle.options_LegendInBarCode) != 0) {
                EditReadableBC(field.Info, field.XPos, field.YPos, field.WritingDirection);
            }
        }

        /// <summary>
        /// Sent first in every ticket buffer, before any content.
        /// </summary>
        private void PrepareEdit() {
            WriteStringBuffer("clip on");
            WriteStringBuffer("clip barcode on");
        }

        /// <summary>
        /// Cancellation prints the remaining tickets through the same path, just without the
        /// access-control barcode.
        /// </summary>
        public override GDeclaration.ERequestStatus Cancel(GRequest request) {
            return Edit_(request, true);
        }

        /// <summary>
        /// Sends the whole ticket in one call and clears the buffer only when that succeeds; a
        /// failure is traced at Information and reported as false.
        /// </summary>
        private bool SendBuffer() {
            try {
                _comm.SendData(_buffer);
            }
            catch (Exception x) {
                GGlobal.Trace(TraceLevel.Information, "Error SendBuffer: " + _buffer.Length + " bytes : " + x.ToString());
                return false;
            }
            GGlobal.Trace(TraceLevel.Information, "SendBuffer: " + _buffer.Length + " bytes");
            ClearSendBuffer();
            return true;
        }

        private void ClearSendBuffer() {
            _buffer = null;
        }

        /// <summary>
        /// Formats with string.Format and appends a carriage-return-terminated command to _buffer.
        /// </summary>
        public void WriteStringBuffer(string format, params object[] args) {
            WriteStringBuffer(string.Format(format, args));
        }

        private void WriteStringBuffer(string s) {
            // Encoding.Default is the system code page, so non-ASCII characters depend on the host
            // settings.
            byte[] bytes = Encoding.Default.GetBytes(s + '\r');
            WriteBinaryBuffer(bytes);
        }

        /// <summary>
        /// Appends by allocating a new array and copying both parts; for example, 10 buffered bytes
        /// plus 5 new ones give a new 15-byte array.
        /// </summary>
        private void WriteBinaryBuffer(params byte[] buf) {
            if (_buffer == null) {
                _buffer = new byte[buf.Length];
                buf.CopyTo(_buffer, 0);
            }
            else {
                byte[] _tmpbuf = _buffer;
                _buffer = new byte[_tmpbuf.Length + buf.Length];
                _tmpbuf.CopyTo(_buffer, 0);
                Array.Copy(buf, 0, _buffer, _tmpbuf.Length, buf.Length);
            }
        }

        /// <summary>
        /// Wraps the setting in quotes inside a Setup command and sends it immediately.
        /// </summary>
        private bool SendSetupCommand(string setupCommand) {
            return SendCommand("Setup \"" + setupCommand + "\"");
        }

        /// <summary>
        /// Sends one carriage-return-terminated command at once, outside _buffer; any exception
        /// from the transport is traced and returns false.
        /// </summary>
        internal bool SendCommand(string command) {
            byte[] bytes = Encoding.Default.GetBytes(command + '\r');
            try {
                _comm.SendData(bytes);
            }
            catch (Exception x) {
                GGlobal.Trace(TraceLevel.Error, "Error SendCommand <" + command + "> : " + x.ToString());
                return false;
            }
            GGlobal.Trace(TraceLevel.Debug, "SendCommand <" + command + ">");
            return true;
        }

        /// <summary>
        /// Formatting overload whose send result is not returned.
        /// </summary>
        internal void SendCommand(string format, params object[] args) {
            SendCommand(string.Format(format, args));
        }

        /// <summary>
        /// Appends a "FILE&amp; LOAD" header with the file name and byte length, then the whole
        /// file, to whatever _buffer already holds and sends it all with SendBuffer.
        /// </summary>
        internal void LoadFileIntoPrinter(string path) {
            var fileInfo = new FileInfo(path);
            var fileStream = new FileStream(path, FileMode.Open, FileAccess.Read);
            WriteStringBuffer("FILE& LOAD \"{0}\",{1}", fileInfo.Name, fileStream.Length);
            var buf = new byte[fileStream.Length];
            fileStream.Read(buf, 0, (int)fileStream.Length);
            WriteBinaryBuffer(buf);
            SendBuffer();
        }
    }

    /// <summary>
    /// Encodes a black-and-white bitmap as a 6-byte header followed by run-length bytes for each
    /// row; one converter instance is used per bitmap.
    /// </summary>
    class PrbufConverter {
        private byte[] _outBuffer;
        private int _outIndex;
        private BWBitmap _bitmap;

        public static byte[] Convert(BWBitmap bitmap) {
            var converter = new PrbufConverter(bitmap);
            return converter.DoConvert();
        }

        private PrbufConverter(BWBitmap bitmap) {
            _bitmap = bitmap;
        }

        private byte[] DoConvert() {
            // Worst case per row is Width+1 run bytes (alternating pixels plus a trailing zero
            // run), plus the 6 header bytes; the array is trimmed afterwards.
            _outBuffer = new byte[_bitmap.Height * (_bitmap.Width + 1) + 6];
            // Header: bytes 64 and 2, then width and height as big-endian 16-bit words.
            WriteBytes(64, 2);
            WriteWordBigEndian((ushort)_bitmap.Width);
            WriteWordBigEndian((ushort)_bitmap.Height);
            for (int y = 0; y < _bitmap.Height; y++) {
                bool sameValue = true;
                // Runs alternate, starting with pixels for which GetPixel is true, and a row ends
                // after a true run. For example, width 5 with pixels T,T,F,F,F gives 2,3,0, and an
                // all-true row of 4 gives just 4.
                for (int x = 0; sameValue || x != _bitmap.Width; sameValue = !sameValue) {
                    int count = 0;
                    for (; x < _bitmap.Width; x++) {
                        bool pixel = _bitmap.GetPixel(x, y);
                        // Runs are capped at 127, so a longer run splits with a zero run between
                        // pieces: 300 true pixels give 127,0,127,0,46.
                        if (pixel != sameValue || count == 127) {
                            break;
                        }
                        count++;
                    }
                    WriteByte((byte)count);
                }
            }
            // Returns only the bytes actually written.
            var output = new byte[_outIndex];
            Array.Copy(_outBuffer, output, _outIndex);
            return output;
        }

        private void WriteBytes(params byte[] buf) {
            Array.Copy(buf, 0, _outBuffer, _outIndex, buf.Length);
            _outIndex += buf.Length;
        }

        private void WriteByte(byte value) {
            _outBuffer[_outIndex++] = value;
        }

        /// <summary>
        /// Writes the high byte first on any host: 300 becomes 0x01, 0x2C.
        /// </summary>
        private void WriteWordBigEndian(ushort value) {
            var bytes = BitConverter.GetBytes(value);
            if (BitConverter.IsLittleEndian) {
                Array.Reverse(bytes);
            }
            WriteBytes(bytes);
        }
    }

    /// <summary>
    /// Read-only holder for an x, y position and an image name, all set once by the constructor.
    /// </summary>
    class PrintImageParam {
        private int _X;
        private int _Y;
        private string _image;

        public PrintImageParam(int x, int y, string image) {
            this._X = x;
            this._Y = y;
            this._image = image;
        }

        public int X {
            get { return _X; }
        }

        public int Y {
            get { return _Y; }
        }

        public string Image {
            get { return _image; }
        }
    }
}
