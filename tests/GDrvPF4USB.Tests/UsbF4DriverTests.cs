/*
 * Tests drive the printer-type-4 driver in two ways: directly, by constructing UsbF4Driver on the
 * GPrinter that SetPrinter writes into Printers.INI, and through the separate print task that
 * PrintTree.RunTask starts on the same copied tree. Each test opens a StandIn, whose printer
 * program runs under socat behind a pseudo-terminal linked at a device path in that tree. The
 * tests judge the driver by what that program leaves in its output folder: commands.log, one
 * jobN.txt per printed ticket and jobN-M.png pictures. Root is shared by all tests, and SetPrinter
 * overwrites both INI files each time, so a test sees only the printer it set last. The usual
 * order is SetPrinter, LoadDriver (which runs Init), then GetStatus, Edit or ConfigureAndTest, and
 * Dispose, and most tests dispose the driver before reading the log.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using GDevice;
using Xunit;
using static PrintTree;

namespace GDrvPF4USB.Tests
{
    /// <summary>
    /// The PF4 printer stand-in at the end of a pseudo-terminal made by socat (stubs/PF4Printer),
    /// with its own device file and output folder; disposing it ends it.
    /// </summary>
    class StandIn : IDisposable
    {
        /// <summary>
        /// Device is a path inside the test tree where socat places its link to the
        /// pseudo-terminal, and Output is that path plus "-out"; for name "serial" they are
        /// Root/serial and Root/serial-out. The driver opens Device, and the tests read Output.
        /// </summary>
        public readonly string Device, Output;
        /// <summary>
        /// Ending this process closes the pseudo-terminal together with the printer program it
        /// runs.
        /// </summary>
        private readonly Process _socat;

        public StandIn(string name)
        {
            Device = Path.Combine(UsbF4DriverTests.Root, name);
            Output = Device + "-out";
            // Creating the files subfolder also creates Output itself; the dialog test later drops
            // a stored image there and expects the printer to list it.
            Directory.CreateDirectory(Path.Combine(Output, "files"));
            string exe = Path.Combine(Path.GetDirectoryName(typeof(StandIn).Assembly.Location), "PF4Printer.exe");
            // The first socat address opens a raw pseudo-terminal without echo and links it at
            // Device; EXEC starts the printer program under mono with Output as its argument, its
            // input and output joined to the terminal.
            _socat = Process.Start(new ProcessStartInfo("socat", "pty,raw,echo=0,link=" + Device + " EXEC:\"mono " + exe + " " + Output + "\"") { UseShellExecute = false });
            // Waits at most 50 × 100 ms = 5 s for the link to appear; the constructor returns
            // without error either way.
            for (int i = 0; i < 50 && !File.Exists(Device); i++) Thread.Sleep(100);
        }

        public string[] Commands()
        {
            // Before the printer has logged anything this gives an empty array, so a count taken
            // at that point is 0.
            string log = Path.Combine(Output, "commands.log");
            return File.Exists(log) ? File.ReadAllLines(log) : new string[0];
        }

        /// <summary>The layout commands of printed ticket n (1 for the first).</summary>
        public string[] Job(int n)
        {
            // Throws if ticket n was never printed, so each call doubles as a check that the job
            // exists.
            return File.ReadAllLines(Path.Combine(Output, "job" + n + ".txt"));
        }

        public void Dispose()
        {
            // Kill runs only while the process is alive, because Kill on an exited process throws;
            // WaitForExit then makes sure socat is gone before the next test links a new terminal.
            if (!_socat.HasExited) _socat.Kill();
            _socat.WaitForExit();
        }
    }

    /// <summary>
    /// The PF4 driver of printer type 4 of Printers.INI, run by the print task or made as its
    /// GPrinterFactory makes it, on a copy of the test tree (G7ROOT), against the printer stand-in.
    /// </summary>
    public class UsbF4DriverTests
    {
        /// <summary>
        /// Initialising this field reads PrintTree.Root, which copies the tree and initialises the
        /// back end first. StandIn builds its paths from this field, so the access-control section
        /// is in place before any printer exists. A static initialiser runs once, so the section is
        /// appended a single time per run.
        /// </summary>
        internal static readonly string Root = MakeTree();

        /// <summary>
        /// The appended section points Assembly at an AccessControl folder one level above the test
        /// assembly's folder, ending in the module name without an extension.
        /// </summary>
        static string MakeTree()
        {
            // The access-control module is found by its path, the test runner being the program.
            File.AppendAllText(Path.Combine(PrintTree.Root, "Shared", "AccessControl.INI"), "[AccessControl]\nAssembly=" + Path.Combine(Path.GetDirectoryName(typeof(StandIn).Assembly.Location), "..", "AccessControl", "AccessControl") + "\n");
            return PrintTree.Root;
        }

        /// <summary>Makes printer 1 of this workstation a PF4 on Param; USB devices go in Workstation.INI.</summary>
        static GPrinter SetPrinter(string param, string usbDevices = "")
        {
            // Printers.INI is replaced as a whole: one printer with LocalPrinterCode 1 on
            // workstation WS1, and Type=4 pointing at section PrinterType4. That section names the
            // driver assembly and class and the vendor and product ids 0d3a and 0b40, the same ids
            // the USB entries in Workstation.INI begin with.
            File.WriteAllText(Path.Combine(Root, "Shared", "Printers.INI"), "[Printers]\nCount=1\n[Printer1]\nWorkstation=WS1\nLocalPrinterCode=1\nName=PF4 test\nParam=" + param + "\nType=4\ncut=1\n" +
                "[PrinterType4]\nAssembly=GDrvPF4USB\nClass=GDrvPF4USB.UsbF4Driver\nLabel=PF4\nPictureWidth=200\nPictureHeight=240\nVendorId=0d3a\nProductId=0b40\n");
            // Key=WS1 equals the printer's Workstation entry. The [USB] section takes the caller's
            // lines, each mapping vendor:product, optionally followed by :serial, to a device
            // path.
            File.WriteAllText(Path.Combine(Root, "Local", "LocalIni", "Workstation.INI"), "[Workstation]\nKey=WS1\n[USB]\n" + usbDevices);
            // First throws when no printer is read back, which fails the test at once.
            return GPrinter.GetAllPrinters().First();
        }

        static GPrinterDriver LoadDriver(GPrinter printer)
        {
            // The driver is built directly rather than through the factory. Init(true, ref
            // message) must return true, and message becomes the assertion text when it does not.
            GPrinterDriver driver = new UsbF4Driver(printer);
            string message = null;
            Assert.True(driver.Init(true, ref message), message);
            return driver;
        }

        static string WriteRequest(string code, int type, int quantity, params string[] lines)
        {
            // For code "B1" the file is Local/PRINT/WAIT/C1_B1_1_1.REQ, the folder from which the
            // print task in the task test picks up waiting requests.
            string file = Path.Combine(Root, "Local", "PRINT", "WAIT", "C1_" + code + "_1_1.REQ");
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            // The [Request] header carries cash desk C1 and printer codes 1, which match printer
            // 1. The caller's lines follow one per line, so they can supply whole sections such as
            // [Field1] with their keys.
            File.WriteAllText(file, "[Request]\nCode=" + code + "\nCashDeskCode=C1\nLocalPrinterCode=1\nDistantPrinterCode=1\nType=" + type + "\nQuantity=" + quantity + "\n" + string.Join("\n", lines) + "\n");
            return file;
        }

        /// <summary>
        /// With a serial Param the driver sends ?prstat one or more times before "input ON", then
        /// the line settings: four checked commands right after it and the receive buffer size
        /// eight places later. The final ?prstat comes from GetStatus. If "input ON" is missing,
        /// IndexOf gives -1 and the check fails.
        /// </summary>
        [Fact]
        public void SerialPrinterGetsItsLineSetupWhenItConnects()
        {
            using (StandIn printer = new StandIn("serial"))
            {
                GPrinterDriver driver = LoadDriver(SetPrinter(printer.Device + ",9600,n,8,1"));
                Assert.Equal(GDeclaration.ERequestStatus.PrinterReady, driver.GetStatus());
                driver.Dispose();
                string[] commands = printer.Commands();
                int setup = Array.IndexOf(commands, "input ON");
                Assert.True(setup > 0 && commands.Take(setup).All(c => c == "?prstat"));
                Assert.Equal(new[] { "sysvar(18)=0", "nasc -2", "Setup \"SER-COM,UART1,NEW LINE,LF\"", "Setup \"SER-COM,UART1,FLOWCONTROL,RTS/CTS,ENABLE\"" }, commands.Skip(setup + 1).Take(4));
                Assert.Equal("Setup \"SER-COM,UART1,REC BUF,55000\"", commands[setup + 8]);
                Assert.Equal("?prstat", commands.Last());
            }
        }

        /// <summary>
        /// Both printers run at once. Param "usb,SN1" must reach the entry carrying serial SN1, and
        /// plain "usb" the entry without one. Comparing only the last four commands shows that,
        /// over USB, no Setup lines come between "input ON" and the status query, unlike on the
        /// serial line.
        /// </summary>
        [Fact]
        public void UsbPrinterIsFoundByItsIdsAndSerialNumberOrByItsIdsAlone()
        {
            using (StandIn first = new StandIn("usb1"))
            using (StandIn second = new StandIn("usb2"))
            {
                string devices = "0d3a:0b40:SN1=" + first.Device + "\n0d3a:0b40=" + second.Device + "\n";
                foreach (var p in new[] { Tuple.Create("usb,SN1", first), Tuple.Create("usb", second) })
                {
                    GPrinterDriver driver = LoadDriver(SetPrinter(p.Item1, devices));
                    Assert.Equal(GDeclaration.ERequestStatus.PrinterReady, driver.GetStatus());
                    driver.Dispose();
                    string[] commands = p.Item2.Commands();
                    Assert.Equal(new[] { "input ON", "sysvar(18)=0", "nasc -2", "?prstat" }, commands.Skip(commands.Length - 4));
                }
            }
        }

        /// <summary>
        /// No StandIn is needed, because the Param names a device but no line settings and the task
        /// stops at startup. The STATUS file is deleted first so the check reads this run's output.
        /// The condition never holds, so RunTask waits until the task exits or 30 s pass. The
        /// status line must start with ERROR, a tab and the printer's Name.
        /// </summary>
        [Fact]
        public void SerialParamWithoutSettingsStopsTheTaskStartWithItsTracedError()
        {
            SetPrinter("/dev/ttyS9");
            string status = Path.Combine(Root, "Local", "PRINT", "GTSKPrinting.STATUS");
            File.Delete(status);
            RunTask(() => false);
            Assert.StartsWith("ERROR\tPF4 test: ", File.ReadAllText(status));
            Assert.Contains("Invalid Printer.Param string </dev/ttyS9>", File.ReadAllText(Path.Combine(Root, "Local", "Trace", "GTSKPrinting.log")));
        }

        /// <summary>
        /// Each case uses its own device name, so no two cases share a printer. Case 9 is 8 | 1,
        /// jam plus cover, and must give CoverOpen, so the cover bit is reported over the jam. Case
        /// 4 gives PrinterError only after four ?prstat queries, while every other case answers
        /// after one.
        /// </summary>
        [Theory]
        [InlineData(0, GDeclaration.ERequestStatus.PrinterReady, 1)]
        [InlineData(1, GDeclaration.ERequestStatus.CoverOpen, 1)]
        [InlineData(32, GDeclaration.ERequestStatus.PrinterOutOfInk, 1)]
        [InlineData(8, GDeclaration.ERequestStatus.CorrectPaperJamm, 1)]
        [InlineData(128, GDeclaration.ERequestStatus.PrintingPaused, 1)]
        [InlineData(9, GDeclaration.ERequestStatus.CoverOpen, 1)]
        [InlineData(4, GDeclaration.ERequestStatus.PrinterError, 4)]
        public void PrinterStatusBitsGiveTheRequestStatus(int bits, GDeclaration.ERequestStatus expected, int queries)
        {
            using (StandIn printer = new StandIn("status" + bits))
            {
                GPrinterDriver driver = LoadDriver(SetPrinter(printer.Device + ",9600,n,8,1"));
                // The first GetStatus, made before the bits are written, lets the driver finish
                // its setup and first query, so the count taken below covers only the second
                // call's queries.
                driver.GetStatus();
                // The value written here is what the next status query is expected to report.
                File.WriteAllText(Path.Combine(printer.Output, "prstat"), bits.ToString());
                int before = printer.Commands().Length;
                Assert.Equal(expected, driver.GetStatus());
                Assert.Equal(Enumerable.Repeat("?prstat", queries), printer.Commands().Skip(before));
                driver.Dispose();
            }
        }

        /// <summary>
        /// The barcode field becomes printer commands in job1.txt with no picture. Format=5 gives
        /// the EAN13 barset, WritingDirection=90 gives "dir 3" where other jobs get "dir 1", and
        /// the last command cuts the ticket.
        /// </summary>
        [Fact]
        public void SmallRequestIsSentAsOneCommandBufferAndCounted()
        {
            using (StandIn printer = new StandIn("buffer"))
            {
                GPrinterDriver driver = LoadDriver(SetPrinter(printer.Device + ",9600,n,8,1"));
                string file = WriteRequest("B1", 1, 1, "FieldCount=1", "[Field1]", "FieldType=3", "Info=4006381333931", "XPos=10", "YPos=5", "YDim=12", "Format=5", "WritingDirection=90");
                GRequest request = ReadRequest(file);
                string text = null;
                Assert.Equal(GDeclaration.ERequestStatus.Printed, driver.Edit(request, ref text));
                driver.Dispose();
                // The printed count is read back from the request's file under PRINT\INPROCESS, so
                // Edit must have written it there.
                Assert.Equal(1, ReadRequest(request.GetFileName(@"PRINT\INPROCESS")).NumberOfPrinted);
                Assert.Equal(new[] { "clip on", "clip barcode on", "an 1", "dir 3", "barset \"EAN13\",5,2,1,96", "barfont OFF", "pp 40,80", "pb \"4006381333931\"", "cut 0 on" }, printer.Job(1));
            }
        }

        /// <summary>
        /// The text field is rendered as a picture, job1-1.png, which the test measures.
        /// </summary>
        [Fact]
        public void NarrowTextIsPrintedWholeEachCharacterInItsXDim()
        {
            using (StandIn printer = new StandIn("narrow"))
            {
                GPrinterDriver driver = LoadDriver(SetPrinter(printer.Device + ",9600,n,8,1"));
                string file = WriteRequest("N1", 1, 1, "FieldCount=1", "[Field1]", "FieldType=1", "Info=1 2 3 4 5 6 7 8 9 0", "XPos=5", "YPos=5", "XDim=1", "YDim=2");
                GRequest request = ReadRequest(file);
                // Deleting the WAIT file shows that Edit works from the request already read into
                // memory.
                File.Delete(file);
                string text = null;
                Assert.Equal(GDeclaration.ERequestStatus.Printed, driver.Edit(request, ref text));
                driver.Dispose();
                using (Bitmap bitmap = new Bitmap(Path.Combine(printer.Output, "job1-1.png")))
                {
                    // Columns holding ink, one run a digit.
                    string ink = new string(Enumerable.Range(0, bitmap.Width).Select(x => Enumerable.Range(0, bitmap.Height).Any(y => bitmap.GetPixel(x, y).GetBrightness() < 0.5f) ? '#' : ' ').ToArray());
                    // Ten digits and nine spaces make 19 characters of XDim 1. At 8 pixels per
                    // unit, the same scale by which the 20×25 photo field becomes 160×200 in the
                    // task test, that is 152 pixels wide, and YDim 2 gives 16 pixels high.
                    Assert.Equal(new Size(152, 16), bitmap.Size);
                    // Splitting on spaces counts the runs of ink columns, so ten runs mean every
                    // digit was drawn apart and none was cut off.
                    Assert.Equal(10, ink.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Length);
                }
            }
        }

        [Fact]
        public void TicketCodesGetPermissionsWhoseBarcodeIsPrintedAndThatCancelWithdraws()
        {
            using (StandIn printer = new StandIn("access"))
            {
                GPrinterDriver driver = LoadDriver(SetPrinter(printer.Device + ",9600,n,8,1"));
                // Two tickets, DAY with no end date and PARK with one, each get a permission from
                // the access-control module.
                string file = WriteRequest("A1", 1, 1, "TicketCount=2", "[Ticket1]", "TicketCode=DAY", "[Ticket2]", "TicketCode=PARK", "ValidTo=2026-04-30");
                GRequest request = ReadRequest(file);
                File.Delete(file);
                string text = null;
                Assert.Equal(GDeclaration.ERequestStatus.Printed, driver.Edit(request, ref text));
                driver.Dispose();
                // RTicketsCodes[1] holds the DAY ticket's permission, as the file line for this
                // number shows. The printed barcode is the number padded to twelve digits, so 7
                // would give "000000000007".
                int number = int.Parse(request.RTicketsCodes[1].PermissionSerialNumber);
                Assert.Contains("pb \"" + number.ToString("D12") + "\"", printer.Job(1));
                string permissions = Path.Combine(Root, "Shared", "AccessPermissions.txt");
                // Line k of AccessPermissions.txt holds permission k, so skipping number - 1 lines
                // starts at this request's first permission. The fields are number, cash desk and
                // request code, ticket code, end date (empty for DAY) and state, and PARK gets
                // number + 1.
                Assert.Equal(new[] { number + ";C1_A1;DAY;;valid", (number + 1) + ";C1_A1;PARK;2026-04-30;valid" }, File.ReadAllLines(permissions).Skip(number - 1));
                Assert.True(GSDControl.GAccessControl.CancelAllPermissionsInRequest(request));
                // After the cancel, every line from this request's first permission on must end in
                // withdrawn.
                Assert.All(File.ReadAllLines(permissions).Skip(number - 1), line => Assert.EndsWith(";withdrawn", line));
            }
        }

        [Fact]
        public void WaitingRequestsArePrintedAndPreviewGoesThroughCancel()
        {
            // Two requests go through the real print task: the ticket with Quantity 2 and a Type 2
            // request, which come out as jobs 1, 2 and 3.
            using (StandIn printer = new StandIn("task"))
            {
                SetPrinter(printer.Device + ",9600,n,8,1");
                Directory.CreateDirectory(Path.Combine(Root, "Local", "PRINT", "PHOTO"));
                // A black 40×50 JPEG saved as PHOTO/P1.JPG is the picture that Field4 names by
                // Info=P1.
                using (Bitmap photo = new Bitmap(40, 50))
                {
                    using (Graphics g = Graphics.FromImage(photo)) g.Clear(Color.Black);
                    photo.Save(Path.Combine(Root, "Local", "PRINT", "PHOTO", "P1.JPG"), System.Drawing.Imaging.ImageFormat.Jpeg);
                }
                string ticket = WriteRequest("T1", 1, 2, "SerialNumber=123456789042", "FieldCount=4", "BackgroundCount=1", "[Background1]", "BackgroundCode=LOGO",
                    "[Field1]", "FieldType=1", "Info=Day pass", "XPos=10", "YPos=5", "XDim=3", "YDim=5",
                    "[Field2]", "FieldType=3", "Info=12345670", "XPos=10", "YPos=20", "YDim=10", "Format=6", "Style=1",
                    "[Field3]", "FieldType=9", "XPos=60", "YPos=5", "XDim=2", "YDim=3", "WritingDirection=90",
                    "[Field4]", "FieldType=2", "Info=P1", "XPos=70", "YPos=5", "XDim=20", "YDim=25");
                string preview = WriteRequest("V1", 2, 1, "FieldCount=1", "[Field1]", "FieldType=1", "Info=Preview", "XPos=10", "YPos=5", "XDim=3", "YDim=5");
                // A request counts as done once its file under INPROCESS reads back with status
                // Printed; ReadRequest returns null while that file is not there yet.
                Func<string, GRequest> done = f => ReadRequest(f.Replace("WAIT", "INPROCESS"));
                RunTask(() => done(ticket) != null && done(ticket).Status == GDeclaration.ERequestStatus.Printed && done(preview) != null && done(preview).Status == GDeclaration.ERequestStatus.Printed);
                Assert.Equal(2, done(ticket).NumberOfPrinted);
                Assert.Equal(1, done(preview).NumberOfPrinted);
                string[] job = printer.Job(1);
                // The second copy must equal the first once its picture names are turned from
                // job2- into job1-, so both copies share one layout.
                Assert.Equal(job, printer.Job(2).Select(c => c.Replace("job2-", "job1-")));
                // Background LOGO is printed first, as stored image LOGO.1 at 0,0, before the
                // first field moves to 40,80.
                Assert.Equal(new[] { "clip on", "clip barcode on", "an 1", "dir 1", "pp 0,0", "primage \"LOGO.1\"", "pp 40,80" }, job.Take(7));
                Assert.Contains("pb \"12345670\"", job);
                Assert.Equal(new[] { "cut 0 on" }, job.Skip(job.Length - 1));
                Assert.Equal(4, job.Count(c => c.StartsWith("prbuf")));
                using (Bitmap serial = new Bitmap(Path.Combine(printer.Output, "job1-3.png")))
                using (Bitmap picture = new Bitmap(Path.Combine(printer.Output, "job1-4.png")))
                {
                    // Field 3, the serial number with WritingDirection=90, is drawn turned, so its
                    // picture is taller than wide.
                    Assert.True(serial.Height > serial.Width);
                    // The photo is scaled to its 20×25 field, giving 160×200 pixels, and its
                    // centre pixel at 80,100 must still be black.
                    Assert.Equal(new Size(160, 200), picture.Size);
                    Assert.Equal(Color.Black.ToArgb(), picture.GetPixel(80, 100).ToArgb());
                }
                // Job 3 is the Type 2 request, which starts like a ticket but without the
                // background image.
                Assert.Equal(new[] { "clip on", "clip barcode on", "pp 40,80" }, printer.Job(3).Take(3));
            }
        }

        /// <summary>
        /// ConfigureAndTest returns only after its dialog is closed, so the test drives that dialog
        /// from Windows Forms timers, whose Tick runs on the UI thread while the dialog is open.
        /// </summary>
        [Fact]
        public void TestDialogShowsPrinterInfoPrintsSampleAndStoredImageAndSendsCommands()
        {
            using (StandIn printer = new StandIn("dialog"))
            {
                GPrinterDriver driver = LoadDriver(SetPrinter(printer.Device + ",9600,n,8,1"));
                Form dialog = null;
                Func<string, Control> control = name => dialog.Controls[name];
                string info = null, reply = null;
                bool printWithoutImages = true;
                string[] images = null;
                // What the user does on the dialog, then on the image dialog it opens (twice:
                // without stored images, then with one).
                System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 300 };
                user.Tick += (s, e) =>
                {
                    // Stopping the timer first makes the handler run only once, and OpenForms[0]
                    // is then the driver's dialog.
                    user.Stop();
                    dialog = Application.OpenForms[0];
                    ((Button)control("cmdPrinterInfo")).PerformClick();
                    info = control("txtDisplay").Text;
                    ((Button)control("cmdPrintSample")).PerformClick();
                    ((Button)control("cmdClear")).PerformClick();
                    control("txtCommand").Text = "?version$(1)";
                    ((Button)control("cmdSendCommand")).PerformClick();
                    reply = control("txtDisplay").Text;
                    // The first pass finds no stored image and only records whether Print is
                    // enabled. The second pass writes LOGO.1 into the printer's files folder and
                    // prints it at 12,5.
                    foreach (bool stored in new[] { false, true })
                    {
                        if (stored) File.WriteAllBytes(Path.Combine(printer.Output, "files", "LOGO.1"), new byte[] { 1, 2, 3 });
                        // A fresh timer is started before each click so that it fires while the
                        // image dialog, OpenForms[1], is open.
                        System.Windows.Forms.Timer image = new System.Windows.Forms.Timer { Interval = 300 };
                        image.Tick += (s2, e2) =>
                        {
                            image.Stop();
                            Form imageDialog = Application.OpenForms[1];
                            ComboBox names = (ComboBox)imageDialog.Controls["cboImage"];
                            if (stored)
                            {
                                images = names.Items.Cast<string>().ToArray();
                                ((NumericUpDown)imageDialog.Controls["updX"]).Value = 12;
                                ((NumericUpDown)imageDialog.Controls["updY"]).Value = 5;
                                ((Button)imageDialog.Controls["cmdPrint"]).PerformClick();
                            }
                            else printWithoutImages = imageDialog.Controls["cmdPrint"].Enabled;
                            ((Button)imageDialog.Controls["cmdClose"]).PerformClick();
                        };
                        image.Start();
                        ((Button)control("cmdPrintImage")).PerformClick();
                    }
                    ((Button)control("cmdClose")).PerformClick();
                };
                user.Start();
                Assert.True(driver.ConfigureAndTest());
                driver.Dispose();
                // The information text begins with the printer's identity and its head of 832 dots
                // at 8 dots/mm, then a blank line and the setup lines.
                Assert.StartsWith("PF4 ticket printer (stand-in)\r\nFirmware 1.00\r\nBoot 1.00\r\nHead 832 dots, 8 dots/mm\r\n\r\nSER-COM,UART1,NEW LINE,LF\r\n", info);
                // The reply echoes the command, then gives the answer and Ok, each followed by CR
                // LF.
                Assert.Equal("?version$(1)\r\nFirmware 1.00\r\nOk\r\n", reply);
                Assert.False(printWithoutImages);
                Assert.Equal(new[] { "LOGO.1" }, images);
                Assert.Equal(new[] { "clip on", "an 1", "dir 1", "pp 0,0", "prline 832,100", "pp 160,200", "dir 4", "pt \"PF4 test\"" }, printer.Job(1));
                // The stored image printed from the dialog lands at 40,96 for the 12,5 entered.
                Assert.Equal(new[] { "clip on", "an 1", "dir 1", "pp 40,96", "primage \"LOGO.1\"" }, printer.Job(2));
                // The printer is set up again once the dialog is closed.
                for (int i = 0; i < 50 && printer.Commands().Last() != "Setup \"SER-COM,UART1,REC BUF,55000\""; i++) Thread.Sleep(100);
                // The last "input ON" coming after the last pf command shows that the line setup
                // was sent again after the dialog's printing.
                Assert.True(Array.LastIndexOf(printer.Commands(), "input ON") > Array.LastIndexOf(printer.Commands(), "pf"));
            }
        }
    }
}
