/*
 * Each test opens DeviceMaintenanceForm on one Param. Co460StandIn's Param is "usb," plus the last
 * word of the first line its process prints, and the last test passes a path where nothing
 * answers. Show runs the form's start work before the checks, which read the single TextBox
 * through Info and the firmware button through Update.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TorvoZo.Devices.Gui;
using Xunit;

namespace TorvoZo.DeviceMaintenanceApplication.Tests
{
	/// <summary>
	/// The maintenance window's jobs against the Co460 stand-in.
	/// </summary>
	public class DeviceMaintenanceFormTests
	{
		/// <summary>
		/// Single throws unless the form directly holds exactly one TextBox.
		/// </summary>
		private static string Info(Form form)
		{
			return form.Controls.OfType<TextBox>().Single().Text;
		}

		private static Button Update(Form form)
		{
			return form.Controls.OfType<Button>().Single(b => b.Text == "Update firmware");
		}

		[Fact]
		public void StartShowsTheDeviceIdentityVersionsAndModules()
		{
			using (Co460StandIn device = new Co460StandIn())
			using (DeviceMaintenanceForm form = new DeviceMaintenanceForm(new[] { device.Param }))
			{
				form.Show();
				Assert.StartsWith("Co460 V3.2.5 46000815", Info(form));
				Assert.Contains("RFID: V1.4.2 CE010402.bin", Info(form));
				Assert.Contains("LCT1, LCT2, BLL_Integrated, BarCodeReader", Info(form));
				Assert.True(Update(form).Enabled);
				Assert.Equal("Co460 Firmware|CU??????.hex|RF805 Firmware|CE??????_24Mhz.bin|RF805 Boot|CB??????_24Mhz.bin|SD805 Script|*.p70", form.FirmwareFilter());
			}
		}

		[Fact]
		public void FirmwareUpdateRunsToTheEndAndTheDeviceReportsTheNewVersion()
		{
			using (Co460StandIn device = new Co460StandIn())
			using (DeviceMaintenanceForm form = new DeviceMaintenanceForm(new[] { device.Param }))
			{
				form.Show();
				// The main and radio files are named to match the filter's CU…hex and
				// CE…_24Mhz.bin patterns and hold 10000 zero bytes each; XX030400.hex matches no
				// pattern.
				string main = Path.Combine(device.Folder, "CU030400.hex"), rfid = Path.Combine(device.Folder, "CE010500_24Mhz.bin");
				string wrong = Path.Combine(device.Folder, "XX030400.hex");
				foreach (string file in new[] { main, rfid, wrong })
					File.WriteAllBytes(file, new byte[10000]);
				foreach (string file in new[] { main, rfid, wrong })
				{
					form.StartUpdate(file);
					// StartUpdate returns while the update is still running, so this loop pumps
					// window messages until IsUpdating clears.
					while (form.IsUpdating)
						Application.DoEvents();
					Assert.True(file == wrong || form.Controls.OfType<ProgressBar>().Single().Value == 100);
				}
				Assert.Contains("Co460 V3.4.0 46000815", Info(form));
				Assert.Contains("RFID: V1.5.0 CE010500.bin", Info(form));
				// The error for the unfitting file leads the text, while the versions installed
				// from the two accepted files appear further in.
				Assert.StartsWith("Firmware XX030400.hex does not fit this device", Info(form));
			}
		}

		[Fact]
		public void StartWithoutDeviceShowsWhyAndLeavesUpdateDisabled()
		{
			using (DeviceMaintenanceForm form = new DeviceMaintenanceForm(new[] { "usb," + Path.Combine(Path.GetTempPath(), "no-co460") }))
			{
				form.Show();
				Assert.Contains("not reachable", Info(form));
				Assert.False(Update(form).Enabled);
			}
		}
	}
}
