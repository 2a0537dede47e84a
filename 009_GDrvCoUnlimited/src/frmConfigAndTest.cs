/*
 * Reads the driver parameters from the driver's config when the dialog is built, shows them as
 * check boxes, and writes them back only through OK, so Cancel leaves the config as it was. The
 * status text and the Rescan and Firmware buttons are refreshed from the coder when the form first
 * appears and again after each rescan or firmware attempt. Both buttons stay disabled while the
 * coder does not answer.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GDevice;

namespace GDrvCoUnlimited
{
	/// <summary>
	/// Configure-and-test dialog of the driver: the coder's status, versions and modules
	/// (Rescan detects the modules again), the driver parameters, and a firmware file to
	/// install. OK saves the parameters into the driver's ini.
	/// </summary>
	internal class frmConfigAndTest : Form
	{
		private readonly GGDrvCoUnlimited _driver;
		private readonly GParam _param;
		private readonly TextBox txtInfo = new TextBox();
		private readonly CheckBox chkReadInfrared = new CheckBox();
		private readonly CheckBox chkDeleteExpired = new CheckBox();
		private readonly CheckBox chkRecycleMDP1 = new CheckBox();
		private readonly CheckBox chkRecycleMDP2 = new CheckBox();
		private readonly CheckBox chkRecyclePassive = new CheckBox();
		private readonly Button cmdRescan = new Button();
		private readonly Button cmdFirmware = new Button();
		private readonly Button cmdOK = new Button();
		private readonly Button cmdCancel = new Button();

		public frmConfigAndTest(GGDrvCoUnlimited driver)
		{
			_driver = driver;
			// The check boxes start from the saved ini values, or from the GParam defaults for
			// missing keys.
			_param = new GParam(driver._config);

			this.Text = driver.Printer.PrinterName;
			this.ClientSize = new Size(480, 390);
			txtInfo.SetBounds(10, 10, 460, 190);
			txtInfo.Multiline = true;
			txtInfo.ReadOnly = true;
			txtInfo.TabStop = false;
			// The check boxes stack 24 pixels apart from y = 210: 210, 234, 258, 282 and 306. The
			// last one ends at 328, above the OK and Cancel row at 354.
			int y = 210;
			foreach (CheckBox chk in new[] { chkReadInfrared, chkDeleteExpired, chkRecycleMDP1, chkRecycleMDP2, chkRecyclePassive })
			{
				chk.SetBounds(10, y, 300, 22);
				y += 24;
			}
			chkReadInfrared.Text = "Read infrared barcodes";
			chkReadInfrared.Checked = _param.ReadInfraredBarCode;
			chkDeleteExpired.Text = "Delete expired levels";
			chkDeleteExpired.Checked = _param.DeleteExpiredLevels;
			chkRecycleMDP1.Text = "Recycle magazine 1";
			chkRecycleMDP1.Checked = _param.RecycleMDP1;
			chkRecycleMDP2.Text = "Recycle magazine 2";
			chkRecycleMDP2.Checked = _param.RecycleMDP2;
			chkRecyclePassive.Text = "Recycle passive source";
			chkRecyclePassive.Checked = _param.RecyclePassive;
			cmdRescan.SetBounds(330, 210, 140, 26);
			cmdRescan.Text = "Rescan";
			cmdFirmware.SetBounds(330, 242, 140, 26);
			cmdFirmware.Text = "Firmware...";
			cmdOK.SetBounds(260, 354, 100, 26);
			cmdOK.Text = "OK";
			cmdCancel.SetBounds(370, 354, 100, 26);
			cmdCancel.Text = "Cancel";
			cmdCancel.DialogResult = DialogResult.Cancel;
			// Enter runs cmdOK_Click. OK has no DialogResult of its own, so the handler sets it
			// after saving.
			this.AcceptButton = cmdOK;
			this.CancelButton = cmdCancel;
			this.Controls.AddRange(new Control[] { txtInfo, chkReadInfrared, chkDeleteExpired, chkRecycleMDP1, chkRecycleMDP2, chkRecyclePassive, cmdRescan, cmdFirmware, cmdOK, cmdCancel });

			cmdRescan.Click += cmdRescan_Click;
			cmdFirmware.Click += cmdFirmware_Click;
			cmdOK.Click += cmdOK_Click;
		}

		protected override void OnShown(EventArgs e)
		{
			base.OnShown(e);
			// The coder is queried once the form is on screen, not while it is being built.
			this.ShowStatus();
		}

		private void ShowStatus()
		{
			bool alive = _driver.IsCo460Alive();
			txtInfo.Text = (alive ? "Connected" : "Not connected") + Environment.NewLine + _driver.GetVersionString();
			// Rescanning and installing firmware both need a connected coder.
			cmdRescan.Enabled = alive;
			cmdFirmware.Enabled = alive;
		}

		private void cmdRescan_Click(object sender, EventArgs e)
		{
			try
			{
				// A failing rescan is reported in a message box, and the status is refreshed
				// either way.
				_driver.RescanUtilisation();
			}
			catch (Exception ex)
			{
				MessageBox.Show(this, ex.Message, this.Text);
			}
			this.ShowStatus();
		}

		private void cmdFirmware_Click(object sender, EventArgs e)
		{
			using (OpenFileDialog dialog = new OpenFileDialog())
			{
				dialog.Filter = _driver.GetFirmwareFilenameFilter();
				// Cancelling the file dialog returns early and skips the status refresh.
				if (dialog.ShowDialog(this) != DialogResult.OK)
					return;
				// A false result from the update is reported with the chosen file name.
				if (!frmFirmwareUpdate.UpdateSingleFirmware(_driver, new GFirmwareUpdate(dialog.FileName)))
					MessageBox.Show(this, "Firmware update failed: " + dialog.FileName, this.Text);
			}
			this.ShowStatus();
		}

		private void cmdOK_Click(object sender, EventArgs e)
		{
			_param.ReadInfraredBarCode = chkReadInfrared.Checked;
			_param.DeleteExpiredLevels = chkDeleteExpired.Checked;
			_param.RecycleMDP1 = chkRecycleMDP1.Checked;
			_param.RecycleMDP2 = chkRecycleMDP2.Checked;
			_param.RecyclePassive = chkRecyclePassive.Checked;
			_param.Save(_driver._config);
			// This line is reached only after Save returns, so if Save throws, the dialog stays
			// open.
			this.DialogResult = DialogResult.OK;
		}
	}
}
