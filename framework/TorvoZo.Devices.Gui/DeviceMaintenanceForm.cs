using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using TorvoZo.Communications;

namespace TorvoZo.Devices.Gui
{
	/// <summary>
	/// Maintenance window of a Co460 coder: connects to the default USB coder, or to the one
	/// args[0] names as a printer Param ("usb,&lt;device&gt;"), shows its identity, versions and
	/// modules, and updates its main or RFID firmware from a file with the device's progress.
	/// </summary>
	public class DeviceMaintenanceForm : Form
	{
		private readonly string _portName;
		private Co460 _co460;
		private readonly TextBox _info = new TextBox();
		private readonly ProgressBar _progress = new ProgressBar();
		private readonly Button _connect = new Button();
		private readonly Button _update = new Button();
		private readonly Button _close = new Button();
		private readonly BackgroundWorker _worker = new BackgroundWorker();

		public DeviceMaintenanceForm(string[] args)
		{
			if (args.Length > 0 && args[0].StartsWith("usb,"))
				_portName = args[0].Substring("usb,".Length);

			this.Text = "Device maintenance";
			this.ClientSize = new Size(520, 330);
			_info.SetBounds(10, 10, 500, 240);
			_info.Multiline = true;
			_info.ReadOnly = true;
			_info.TabStop = false;
			_info.ScrollBars = ScrollBars.Vertical;
			_progress.SetBounds(10, 260, 500, 20);
			_connect.SetBounds(10, 292, 120, 28);
			_connect.Text = "Connect";
			_update.SetBounds(140, 292, 120, 28);
			_update.Text = "Update firmware";
			_close.SetBounds(390, 292, 120, 28);
			_close.Text = "Close";
			this.Controls.AddRange(new Control[] { _info, _progress, _connect, _update, _close });

			_connect.Click += (sender, e) => this.ConnectDevice();
			_update.Click += (sender, e) => this.ChooseFirmware();
			_close.Click += (sender, e) => this.Close();
			_worker.WorkerReportsProgress = true;
			_worker.DoWork += (sender, e) => this.UpdateFirmware((string)e.Argument);
			_worker.ProgressChanged += (sender, e) => _progress.Value = Math.Min(100, Math.Max(0, e.ProgressPercentage));
			_worker.RunWorkerCompleted += (sender, e) => this.ShowDevice(e.Error);
		}

		public bool IsUpdating
		{
			get { return _worker.IsBusy; }
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			this.ConnectDevice();
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			this.Disconnect();
			base.OnFormClosed(e);
		}

		private void Disconnect()
		{
			if (_co460 != null)
			{
				_co460.Disconnect();
				_co460.Dispose();
			}
			_co460 = null;
		}

		/// <summary>
		/// Connects again (or the first time) and shows the device, or why it cannot be reached.
		/// </summary>
		public void ConnectDevice()
		{
			this.Disconnect();
			CommunicationConfigCollection cfg = new CommunicationConfigCollection();
			cfg.Add(_portName == null ? new UsbCommunicationConfig() : new UsbCommunicationConfig(_portName));
			cfg.Add(new TorvoZoUsbDeviceProtocolConfig(16, 1));
			Co460 co460 = new Co460(CommunicationFactory.CreateCommunicationStack(cfg));
			try
			{
				co460.Connect();
				_co460 = co460;
				_co460.NotifySent += (sender, e) =>
				{
					if (e is DownloadNotifyEventArgs)
						_worker.ReportProgress((int)((DownloadNotifyEventArgs)e).PercentageDone);
				};
				_co460.FirmwareUpdateChanged += (sender, e) => _worker.ReportProgress(e.UpdateProgress);
				_co460.Bll4Device.FirmwareUpdateChanged += (sender, e) => _worker.ReportProgress(e.UpdateProgress);
				this.ShowDevice(null);
			}
			catch (Exception ex)
			{
				co460.Dispose();
				this.ShowDevice(ex);
			}
		}

		private void ShowDevice(Exception error)
		{
			StringBuilder sb = new StringBuilder();
			if (error != null)
				sb.AppendLine(error.Message);
			if (_co460 != null)
			{
				sb.AppendLine(_co460.VersionString + " " + _co460.SerialNumber);
				foreach (VersionInfo vi in _co460.VersionInfo.Where(v => v.ComponentCategory == "RFID"))
				{
					string file = String.Format("{0}{1:D2}{2:D2}{3:D2}.{4}", vi.FirmwareFilePrefix, vi.FirmwareVersion.Major,
						vi.FirmwareVersion.Minor, vi.FirmwareVersion.Build, vi.FirmwareFileExtension);
					if (vi.FirmwareCategory == "Script")
						sb.AppendLine("  Script: " + file);
					else
						sb.AppendLine(String.Format("  {0}: V{1} {2}", vi.FirmwareCategory == "Appl" ? "RFID" : vi.FirmwareCategory, vi.FirmwareVersion, file));
				}
				foreach (ComponentInfo ci in _co460.GetUtilisationInfo().Where(c => c.Id != ComponentId.FactoryStatus))
					sb.AppendLine("  " + ci.Id + " " + ci.Info.TrimEnd('\0'));
				sb.Append("  " + _co460.GetUtilisation().Bits);
			}
			_info.Text = sb.ToString();
			_update.Enabled = _co460 != null && !_worker.IsBusy;
			_connect.Enabled = !_worker.IsBusy;
		}

		/// <summary>
		/// "name|pattern" pairs of the firmware files this device takes.
		/// </summary>
		public string FirmwareFilter()
		{
			StringBuilder filter = new StringBuilder();
			foreach (VersionInfo vi in _co460.VersionInfo.Where(v => v.FirmwareCategory == "Appl" || v.ComponentCategory == "RFID" && v.FirmwareCategory == "Boot"))
			{
				bool isMain = vi.ComponentCategory == "Main";
				string suffix = vi.FirmwareFilePrefix == "CE" || vi.FirmwareFilePrefix == "CB" ? "_24Mhz" : "";
				filter.AppendFormat("{0}{1} {2}|{3}??????{4}.{5}", filter.Length > 0 ? "|" : "", isMain ? vi.DeviceType : vi.BoardId,
					vi.FirmwareCategory == "Appl" ? "Firmware" : vi.FirmwareCategory, vi.FirmwareFilePrefix, suffix, vi.FirmwareFileExtension);
			}
			Bll4VersionInfo app = _co460.Bll4Device.ApplicationVersionInfo, boot = _co460.Bll4Device.BootloaderVersionInfo;
			if (app != null && app.DeviceType == "SD805" && boot != null && boot.FwVersion >= new Version(1, 0, 6))
				filter.Append("|SD805 Script|*.p70");
			return filter.ToString();
		}

		private void ChooseFirmware()
		{
			using (OpenFileDialog dialog = new OpenFileDialog())
			{
				dialog.Filter = this.FirmwareFilter();
				if (dialog.ShowDialog(this) == DialogResult.OK)
					this.StartUpdate(dialog.FileName);
			}
		}

		/// <summary>
		/// Updates the firmware from file on a worker; the window shows the device again when
		/// the update ends.
		/// </summary>
		public void StartUpdate(string file)
		{
			_progress.Value = 0;
			_update.Enabled = false;
			_connect.Enabled = false;
			_worker.RunWorkerAsync(file);
		}

		private void UpdateFirmware(string file)
		{
			VersionInfo main = _co460.VersionInfo.First(v => v.ComponentCategory == "Main" && v.FirmwareCategory == "Appl");
			if (Regex.IsMatch(Path.GetFileName(file), "^" + main.FirmwareFilePrefix + @"\d{6}.*\." + main.FirmwareFileExtension + "$", RegexOptions.IgnoreCase))
				_co460.UpdateFirmwareMain(file);
			else if (_co460.Version.Major == 3 && _co460.Version.Minor >= 2)
				_co460.UpdateFirmwareBll4(file);
			else
				_co460.Bll4Device.UpdateFirmware(file);
		}
	}
}
