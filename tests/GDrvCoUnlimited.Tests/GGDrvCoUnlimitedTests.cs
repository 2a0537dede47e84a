using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using GDevice;
using Xunit;

namespace GDrvCoUnlimited.Tests
{
	/// <summary>
	/// The Co460 driver of printer type 20 of Printers.INI, made as GPrinterFactory makes it or run
	/// by the print task, on a copy of the test tree (G7ROOT), against the coder stand-in.
	/// </summary>
	public class GGDrvCoUnlimitedTests
	{
		private static readonly string Root = MakeTree();

		private static string MakeTree()
		{
			string source = Environment.GetEnvironmentVariable("G7ROOT").TrimEnd('/');
			string target = Path.Combine(Path.GetTempPath(), "GDrvCoUnlimited.Tests." + Process.GetCurrentProcess().Id);
			foreach (string f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
			{
				Directory.CreateDirectory(Path.GetDirectoryName(f.Replace(source, target)));
				File.Copy(f, f.Replace(source, target));
			}
			Directory.CreateDirectory(Path.Combine(target, "Shared", "Firmware"));
			File.AppendAllText(Path.Combine(target, "Local", "LocalIni", "Workstation.INI"), "[Season]\nActive=S24\n");
			Environment.SetEnvironmentVariable("G7ROOT", target);
			new GBasic.GBGlobal().GB.Init(true);
			return target;
		}

		private static string Ini
		{
			get { return Path.Combine(Root, "Local", "LocalIni", "S24", "GDrvCOUnlimited.ini"); }
		}

		/// <summary>Makes printer 1 of this workstation a Co460 on Param, and loads its driver.</summary>
		private static GPrinterDriver LoadDriver(string param)
		{
			File.WriteAllText(Path.Combine(Root, "Shared", "Printers.INI"), "[Printers]\nCount=1\n[Printer1]\nWorkstation=WS1\nLocalPrinterCode=1\nName=Coder\nParam=" + param + "\nType=20\n" +
				"[PrinterType20]\nAssembly=GDrvCoUnlimited\nClass=GDrvCoUnlimited.GGDrvCoUnlimited\nPictureWidth=240\nPictureHeight=300\nFirmwareUpdate=Firmware\n");
			GPrinterDriver driver = new GGDrvCoUnlimited(GPrinter.GetAllPrinters().First());
			string message = null;
			Assert.True(driver.Init(true, ref message), message);
			return driver;
		}

		private static GRequest Request(string code, int type, params string[] lines)
		{
			string file = Path.Combine(Root, "Local", "PRINT", "INPROCESS", "C1_" + code + "_1_1.REQ");
			Directory.CreateDirectory(Path.GetDirectoryName(file));
			File.WriteAllText(file, "[Request]\nCode=" + code + "\nCashDeskCode=C1\nLocalPrinterCode=1\nDistantPrinterCode=1\nType=" + type + "\nQuantity=1\n" + string.Join("\n", lines) + "\n");
			GRequest request = null;
			Assert.True(new GDevGlobal().GDev.FindRequest(file, ref request));
			return request;
		}

		[Fact]
		public void InitWritesTheSeasonIniAndStatusSendsTheBarcodeFilterOrTellsTheCoderIsDisconnected()
		{
			using (Co460StandIn coder = new Co460StandIn())
			{
				File.Delete(Ini);
				GPrinterDriver driver = LoadDriver(coder.Param);
				Assert.Contains("DeleteExpiredLevels=True", File.ReadAllText(Ini));
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, driver.GetStatus());
				Assert.Equal("OK 1", coder.Ask("GETCONFIG"));
				driver.Dispose();
			}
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
				GRequest second = Request("S2", 4, "Media=1", "PaperSource=" + (int)GDeclaration.EPaperSource.SourceMDP2);
				Assert.False(reader.GetSerialNumber(second));
				Assert.Equal(GDeclaration.ERequestStatus.PaperSourceNotPresent, second.Status);
				Assert.Equal("Paper2", second.StatusText);
				GRequest first = Request("S1", 4, "Media=1", "PaperSource=" + (int)GDeclaration.EPaperSource.SourceMDP1);
				Assert.True(reader.GetSerialNumber(first));
				Assert.Equal(GDeclaration.ERequestStatus.DriverReady, first.Status);
				Assert.Contains("Source=LCT1", File.ReadAllText(Path.Combine(coder.Folder, "out", "card-0001.txt")));
				driver.Dispose();
			}
		}

		[Theory]
		[InlineData("3.2.5")]
		[InlineData("3.1.0")]
		public void FirmwareUpdatesAreFoundRoutedByTheirFileAndAppliedWithProgress(string mainVersion)
		{
			using (Co460StandIn coder = new Co460StandIn(s => s.Replace("CU hex 3.2.5", "CU hex " + mainVersion)))
			{
				string folder = Path.Combine(Root, "Shared", "Firmware");
				foreach (string f in Directory.GetFiles(folder))
					File.Delete(f);
				foreach (string name in new[] { "CU030100.hex", "CU030300.hex", "CE010400_24Mhz.bin", "CE010500_24Mhz.bin", "XX030300.hex" })
					File.WriteAllBytes(Path.Combine(folder, name), new byte[9000]);
				GPrinterDriver driver = LoadDriver(coder.Param);
				IFirmwareUpdatable firmware = (IFirmwareUpdatable)driver;
				GFirmwareUpdate[] updates = firmware.QueryFirmwareUpdates();
				Assert.Equal(new[] { "CU030300.hex", "CE010500_24Mhz.bin" }, updates.Select(u => Path.GetFileName(u.Filename)));
				Assert.Equal(new[] { "Co460 Firmware", "RF805 Firmware" }, updates.Select(u => u.Name));
				foreach (GFirmwareUpdate update in updates)
				{
					Assert.True(firmware.ApplyFirmwareUpdate(update));
					Assert.Equal(100, firmware.GetFirmwareUpdateProgress().Percent);
				}
				Assert.Equal("OK 46000815 Co460 V3.3.0", coder.Ask("IDENT"));
				Assert.Contains("RFID|Appl|CE|bin|1.5.0", coder.Ask("VERSIONS"));
				Assert.Null(firmware.QueryFirmwareUpdates());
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
				System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 300 };
				user.Tick += (s, e) =>
				{
					user.Stop();
					Form dialog = Application.OpenForms[0];
					info = dialog.Controls.OfType<TextBox>().Single().Text;
					dialog.Controls.OfType<CheckBox>().Single(c => c.Text == "Read infrared barcodes").Checked = true;
					dialog.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
				};
				user.Start();
				Assert.True(driver.ConfigureAndTest());
				driver.Dispose();
				Assert.StartsWith("Connected\r\nCo460 V3.2.5 46000815\r\n  RFID: V1.4.2 CE010402.bin\r\n", info.Replace(Environment.NewLine, "\r\n"));
				Assert.Contains("ReadInfraredBarCode=True", File.ReadAllText(Ini));
				Assert.Equal("OK 3", coder.Ask("GETCONFIG"));
			}
		}
	}
}
