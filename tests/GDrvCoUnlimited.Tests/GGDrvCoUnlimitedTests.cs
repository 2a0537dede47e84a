using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using GBasicCS;
using GDevice;
using Xunit;
using static PrintTree;

namespace GDrvCoUnlimited.Tests
{
	/// <summary>
	/// The Co460 driver of printer type 20 of Printers.INI, made as GPrinterFactory makes it or run
	/// by the print task, on a copy of the test tree (G7ROOT), against the coder stand-in.
	/// </summary>
	public class GGDrvCoUnlimitedTests
	{
		/// <summary>
		/// The season's driver settings file, under the active season code. The Init and
		/// ConfigureAndTest tests delete it first so that they see only what the driver itself
		/// writes.
		/// </summary>
		private static string Ini
		{
			get { return Path.Combine(Root, "Local", "LocalIni", new GBasic.GBGlobal().GB.ActiveSeasonCode, "GDrvCOUnlimited.ini"); }
		}

		/// <summary>Makes printer 1 of this workstation a Co460 on Param.</summary>
		private static GPrinter SetPrinter(string param)
		{
			// Printer type 20 names the assembly and class to load.
			// FirmwareUpdateDirectory=Firmware matches the Shared/Firmware folder that the
			// firmware test fills.
			File.WriteAllText(Path.Combine(Root, "Shared", "Printers.INI"), "[Printers]\nCount=1\n[Printer1]\nWorkstation=WS1\nLocalPrinterCode=1\nName=Coder\nParam=" + param + "\nType=20\n" +
				"[PrinterType20]\nAssembly=GDrvCoUnlimited\nClass=GDrvCoUnlimited.GGDrvCoUnlimited\nPictureWidth=240\nPictureHeight=300\nFirmwareUpdateDirectory=Firmware\n");
			return GPrinter.GetAllPrinters().First();
		}

		private static GPrinterDriver LoadDriver(string param)
		{
			GPrinterDriver driver = new GGDrvCoUnlimited(SetPrinter(param));
			string message = null;
			// Init(true, ...) must succeed for every test that loads a driver, including the one
			// with no coder behind it. Its message becomes the failure text.
			Assert.True(driver.Init(true, ref message), message);
			return driver;
		}

		/// <summary>Writes a request of cash desk C1 for printer 1 into a PRINT folder; answers the file.</summary>
		private static string WriteRequest(string folder, string code, int type, params string[] lines)
		{
			// The name is built from cash desk C1, the request code and printer 1, so two requests
			// in one test need distinct codes.
			string file = Path.Combine(Root, "Local", "PRINT", folder, "C1_" + code + "_1_1.REQ");
			Directory.CreateDirectory(Path.GetDirectoryName(file));
			File.WriteAllText(file, "[Request]\nCode=" + code + "\nCashDeskCode=C1\nCompanyCode=59\nLocalPrinterCode=1\nDistantPrinterCode=1\nType=" + type + "\nQuantity=1\n" + string.Join("\n", lines) + "\n");
			// For a WAIT request, this gives the same name under INPROCESS, which is the path the
			// print-task test polls. An INPROCESS request keeps its path.
			return file.Replace("WAIT", "INPROCESS");
		}

		private static GRequest Request(string code, int type, params string[] lines)
		{
			// Writes straight into INPROCESS and reads the request back, so the driver can be
			// called without the print task.
			return ReadRequest(WriteRequest("INPROCESS", code, type, lines));
		}

		[Fact]
		public void KeycardCodedByThePrintTaskIsReadBackOnTheReader()
		{
			using (Co460StandIn coder = new Co460StandIn())
			{
				SetPrinter(coder.Param);
				// The task then starts without a saved last ticket number.
				File.Delete(Path.Combine(Root, "Local", "PRINT", "LastTicketNumber.INI"));
				string edit = WriteRequest("WAIT", "K1", 1, "PaperSource=9", "SupportCode=KC1", "SupportCompanyCode=59", "MainTicketCode=T0001", "FieldCount=1", "TicketCount=1",
					"[Field1]", "FieldType=1", "Info=Forfait", "XPos=5", "YPos=5", "XDim=3", "YDim=5", "[Ticket1]", "TicketCode=FA", "ValidTo=2026-04-30");
				// Runs the print task until the request is found under INPROCESS with status
				// Printed.
				RunTask(() => ReadRequest(edit) != null && ReadRequest(edit).Status == GDeclaration.ERequestStatus.Printed);
				GRequest coded = ReadRequest(edit);
				Assert.Equal(1, coded.NumberOfPrinted);
				// Each coded ticket's permission id is the card serial number, a dot and the
				// ticket's index: ticket 1 gives serial + ".1".
				Assert.Equal(coded.SerialNumber.Value + ".1", coded.RTicketsCodes[1].PermissionUPID);
				// Copying the coded card file to passive.txt is what lets the following read
				// request find a card.
				File.Copy(Path.Combine(coder.Folder, "out", "card-0001.txt"), Path.Combine(coder.Folder, "passive.txt"));
				string read = WriteRequest("WAIT", "R1", 3, "PaperSource=3");
				// The read is done once PermissionsRawData is filled in.
				RunTask(() => ReadRequest(read) != null && ReadRequest(read).PermissionsRawData != null);
				GRequest back = ReadRequest(read);
				Assert.Equal(coded.SerialNumber.Value, back.SerialNumber.Value);
				// The raw data holds ticket index 1, TicketCode FA and the ValidTo date, separated
				// by semicolons.
				Assert.Equal("1;FA;2026-04-30", back.PermissionsRawData);
			}
		}

		[Fact]
		public void PaperTicketBarcodeIsReadBackFromThePresentedTicket()
		{
			using (Co460StandIn coder = new Co460StandIn())
			{
				GPrinterDriver driver = LoadDriver(coder.Param);
				GRequest ticket = Request("P1", 1, "PaperSource=12", "SupportCode=P1", "SupportCompanyCode=59", "SerialNumber=123456789042", "FieldCount=1",
					"[Field1]", "FieldType=3", "Info=4006381333931", "XPos=5", "YPos=20", "YDim=10", "Format=5");
				string text = null;
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, driver.Edit(ticket, ref text));
				Assert.Contains("Barcode=EAN13|399|60|", File.ReadAllText(Path.Combine(coder.Folder, "out", "card-0001.txt")));
				File.Copy(Path.Combine(coder.Folder, "out", "card-0001.txt"), Path.Combine(coder.Folder, "passive.txt"));
				GRequest read = Request("R2", 3, "PaperSource=12");
				// Reads the card copied into passive.txt and takes its barcode back.
				Assert.True(((IPrinterReadPermission)driver).ReadPermission(read));
				Assert.Equal("4006381333931", read.BarcodeData);
				// Reading also leaves a card file, the second one of this test.
				Assert.True(File.Exists(Path.Combine(coder.Folder, "out", "card-0002.txt")));
				// Nothing is copied to passive.txt before this request, so the read fails with
				// krReadingMediaError.
				GRequest none = Request("R3", 3, "PaperSource=12");
				Assert.False(((IPrinterReadPermission)driver).ReadPermission(none));
				Assert.Equal(GDeclaration.ERequestStatus.krReadingMediaError, none.Status);
				driver.Dispose();
			}
		}

		[Fact]
		public void TextFieldsLandOnTheCardWhereTheLayoutPutsThemReadingInTheirDirection()
		{
			using (Co460StandIn coder = new Co460StandIn())
			{
				GPrinterDriver driver = LoadDriver(coder.Param);
				GRequest ticket = Request("T1", 1, "PaperSource=12", "SupportCode=P1", "SupportCompanyCode=59", "FieldCount=2",
					"[Field1]", "FieldType=1", "Info=Tageskarte", "XPos=5", "YPos=5", "XDim=3", "YDim=5",
					"[Field2]", "FieldType=1", "Info=Quer", "XPos=70", "YPos=5", "XDim=3", "YDim=5", "WritingDirection=90");
				string text = null;
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, driver.Edit(ticket, ref text));
				// Disposed before the PNG is opened.
				driver.Dispose();
				using (Bitmap card = new Bitmap(Path.Combine(coder.Folder, "out", "card-0001.png")))
				{
					// The card turned back to the layout's axes; the driver counts device x back from 639.
					card.RotateFlip(RotateFlipType.Rotate270FlipNone);
					// Each tuple holds the field text, its XPos and its rotation. YPos is 5 for
					// both fields.
					foreach (var field in new[] { Tuple.Create("Tageskarte", 5, 0), Tuple.Create("Quer", 70, 90) })
					{
						// Renders the field again with the same size and rotation, as the
						// reference the card must match.
						PrintTextAnswer answer = new PrintContext(1023, 639, 12).PrintText(field.Item1, new PointF(field.Item2, 5), new PrintTextParam { FontHeight = 5, FontWidth = 3, Rotation = field.Item3 });
						BWBitmap expected = new BWBitmap(answer.bmp, answer.Rotation);
						int wrong = 0;
						// A card pixel counts as set when its brightness is below 0.5. The
						// reference is compared one row lower (Location.Y + 1) and must match with
						// no wrong pixel.
						for (int x = 0; x < expected.Width; x++)
							for (int y = 0; y < expected.Height; y++)
								if (expected.GetPixel(x, y) != card.GetPixel(answer.Location.X + x, answer.Location.Y + 1 + y).GetBrightness() < 0.5f)
									wrong++;
						Assert.Equal(0, wrong);
					}
				}
			}
		}

		[Fact]
		public void PurseWrittenOnACardLeftInTheCoderIsReadBackOnceEjectCardPutItOut()
		{
			using (Co460StandIn coder = new Co460StandIn())
			{
				GPrinterDriver driver = LoadDriver(coder.Param);
				IPrinterMonetic purse = (IPrinterMonetic)driver;
				string card = Path.Combine(coder.Folder, "out", "card-0001.txt");
				// MoneticFunction=3 writes the purse data with the card held in the coder.
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, purse.TreatMonetic(Request("M1", 8, "PaperSource=9", "MoneticFunction=3", "MoneticData=PURSE 25.00")));
				// While the card stays in the coder, no card file exists yet.
				Assert.False(File.Exists(card));
				Assert.True(((IPrinterReadPermission)driver).EjectCard(Request("E1", 3, "PaperSource=9")));
				// EjectCard made the card file appear. Copying it to passive.txt presents the card
				// for the read.
				File.Copy(card, Path.Combine(coder.Folder, "passive.txt"));
				// MoneticFunction=2 reads the purse back from PaperSource 3.
				GRequest read = Request("M2", 8, "PaperSource=3", "MoneticFunction=2");
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, purse.TreatMonetic(read));
				Assert.Equal("PURSE 25.00", read.MoneticData);
				driver.Dispose();
			}
		}

		[Fact]
		public void InitWritesTheSeasonIniAndStatusSendsTheBarcodeFilterOrTellsTheCoderIsDisconnected()
		{
			using (Co460StandIn coder = new Co460StandIn())
			{
				File.Delete(Ini);
				GPrinterDriver driver = LoadDriver(coder.Param);
				// Init wrote the deleted settings file again with its defaults.
				Assert.Contains("DeleteExpiredLevels=True", File.ReadAllText(Ini));
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, driver.GetStatus());
				Assert.Equal("OK 1", coder.Ask("GETCONFIG"));
				driver.Dispose();
			}
			// A path with no coder: Init still succeeds, but GetStatus answers
			// DisconnectedPrinter.
			GPrinterDriver absent = LoadDriver("usb," + Path.Combine(Root, "no-coder"));
			Assert.Equal(GDeclaration.ERequestStatus.DisconnectedPrinter, absent.GetStatus());
		}

		[Fact]
		public void PaperSourceWhoseMagazineIsAbsentEndsPaperSourceNotPresent()
		{
			using (Co460StandIn coder = new Co460StandIn(s => s.Replace("LCT2=", ";LCT2=")))
			{
				GPrinterDriver driver = LoadDriver(coder.Param);
				IPrinterReadPermission reader = (IPrinterReadPermission)driver;
				GRequest second = Request("S2", 4, "PaperSource=" + (int)GDeclaration.EPaperSource.SourceMDP2);
				Assert.False(reader.GetSerialNumber(second));
				Assert.Equal(GDeclaration.ERequestStatus.PaperSourceNotPresent, second.Status);
				// StatusText names the missing paper source.
				Assert.Equal("Paper2", second.StatusText);
				GRequest first = Request("S1", 4, "PaperSource=" + (int)GDeclaration.EPaperSource.SourceMDP1);
				Assert.True(reader.GetSerialNumber(first));
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, first.Status);
				// The card was taken from magazine 1, the only one present.
				Assert.Contains("Source=LCT1", File.ReadAllText(Path.Combine(coder.Folder, "out", "card-0001.txt")));
				driver.Dispose();
			}
		}

		[Theory]
		[InlineData("3.2.5")]
		[InlineData("3.1.0")]
		public void FirmwareUpdatesAreFoundRoutedByTheirFileAndAppliedWithProgress(string mainVersion)
		{
			// The coder reports main firmware 3.2.5 or 3.1.0. CU030100 is older than the first and
			// equal to the second, so in both cases it must not be offered.
			using (Co460StandIn coder = new Co460StandIn(s => s.Replace("CU hex 3.2.5", "CU hex " + mainVersion)))
			{
				string folder = Path.Combine(Root, "Shared", "Firmware");
				Directory.CreateDirectory(folder);
				foreach (string f in Directory.GetFiles(folder))
					File.Delete(f);
				// Each kind has two candidates. Only CU030300, CE010500 and CB010700 are kept, and
				// XX030300 has an unknown prefix.
				foreach (string name in new[] { "CU030100.hex", "CU030300.hex", "CE010400_24Mhz.bin", "CE010500_24Mhz.bin", "CB010700_24Mhz.bin", "XX030300.hex" })
					File.WriteAllBytes(Path.Combine(folder, name), new byte[9000]);
				GPrinterDriver driver = LoadDriver(coder.Param);
				IFirmwareUpdatable firmware = (IFirmwareUpdatable)driver;
				GFirmwareUpdate[] updates = firmware.QueryFirmwareUpdates();
				// Expected order: main firmware, then RFID boot, then RFID firmware. Each entry
				// carries the name the driver gives it.
				Assert.Equal(new[] { "CU030300.hex", "CB010700_24Mhz.bin", "CE010500_24Mhz.bin" }, updates.Select(u => Path.GetFileName(u.Filename)));
				Assert.Equal(new[] { "Co460 Firmware", "RF805 Boot", "RF805 Firmware" }, updates.Select(u => u.Name));
				foreach (GFirmwareUpdate update in updates)
				{
					Assert.True(firmware.ApplyFirmwareUpdate(update));
					// Progress is at 100 percent once each update returns.
					Assert.Equal(100, firmware.GetFirmwareUpdateProgress().Percent);
				}
				Assert.Equal("OK 46000815 Co460 V3.3.0", coder.Ask("IDENT"));
				Assert.Contains("RFID|Appl|CE|bin|1.5.0", coder.Ask("VERSIONS"));
				// With everything applied, no update is left, and the answer is null rather than
				// an empty array.
				Assert.Null(firmware.QueryFirmwareUpdates());
				// A file whose prefix is unknown is refused even when it is named directly.
				Assert.False(firmware.ApplyFirmwareUpdate(new GFirmwareUpdate(Path.Combine(folder, "XX030300.hex"))));
				driver.Dispose();
			}
		}

		[Fact]
		public void CoderWithoutRfidModuleTakesItsMainFirmwareAndRefusesAnRfidFile()
		{
			using (Co460StandIn coder = new Co460StandIn(s => s.Replace("BLL_Integrated=", ";BLL_Integrated=")))
			{
				string main = Path.Combine(coder.Folder, "CU030400.hex"), rfid = Path.Combine(coder.Folder, "CE010500_24Mhz.bin");
				File.WriteAllBytes(main, new byte[100]);
				File.WriteAllBytes(rfid, new byte[100]);
				GPrinterDriver driver = LoadDriver(coder.Param);
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, driver.GetStatus());
				Assert.True(((IFirmwareUpdatable)driver).ApplyFirmwareUpdate(new GFirmwareUpdate(main)));
				Assert.Equal("OK 46000815 Co460 V3.4.0", coder.Ask("IDENT"));
				Assert.False(((IFirmwareUpdatable)driver).ApplyFirmwareUpdate(new GFirmwareUpdate(rfid)));
				// The refused RFID file is logged with its full path in the printing task's trace.
				Assert.Contains("Error: Invalid firmware file : " + rfid, File.ReadAllText(Path.Combine(Root, "Local", "Trace", "GTSKPrinting.log")));
				driver.Dispose();
			}
		}

		[Fact]
		public void ConfigureAndTestSavesTheParametersAndSendsTheConfigurationAgain()
		{
			using (Co460StandIn coder = new Co460StandIn())
			{
				File.Delete(Ini);
				GPrinterDriver driver = LoadDriver(coder.Param);
				string info = null;
				// ConfigureAndTest shows a modal dialog and blocks. This timer's Tick runs on that
				// dialog's message loop and plays the user.
				System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 300 };
				user.Tick += (s, e) =>
				{
					user.Stop();
					// The dialog is taken to be the only open form.
					Form dialog = Application.OpenForms[0];
					info = dialog.Controls.OfType<TextBox>().Single().Text;
					dialog.Controls.OfType<CheckBox>().Single(c => c.Text == "Read infrared barcodes").Checked = true;
					dialog.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
				};
				user.Start();
				Assert.True(driver.ConfigureAndTest());
				driver.Dispose();
				// Line breaks are normalised first. The info text starts with the connection
				// state, then the coder's model, version and serial number, then the RFID module's
				// version and file.
				Assert.StartsWith("Connected\r\nCo460 V3.2.5 46000815\r\n  RFID: V1.4.2 CE010402.bin\r\n", info.Replace(Environment.NewLine, "\r\n"));
				Assert.Contains("ReadInfraredBarCode=True", File.ReadAllText(Ini));
				// The saved infrared setting is sent to the coder again: the filter is now 3,
				// where it was 1 after Init.
				Assert.Equal("OK 3", coder.Ask("GETCONFIG"));
			}
		}
	}
}
