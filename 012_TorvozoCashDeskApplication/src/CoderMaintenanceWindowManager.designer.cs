#pragma warning disable 1591

namespace Torvozo.CashDeskApplication
{
	using System;
	using System.Drawing;
	using System.IO;
	using System.Threading;
	using System.Windows.Forms;
	using Torvozo.Application;
	using Torvozo.CashDeskApplication.Properties;
	using Torvozo.CashDeskServices;
	using Torvozo.Internationalization;
	using Torvozo.Services;
	using LoginView = Torvozo.CashDeskServices.LoginView;
	using TorvoZo.Windows.Forms;

	public partial class CoderMaintenanceWindowManager : Torvozo.CashDeskPresentationLayer.CoderMaintenanceWindowManager
	{
		private const int _cLocalizationDomain = 64;

		private Icon _defaultIcon;
		private Image _defaultImage;
		private Context _currentContext;

		private static string FindMessage(LocalizationEnum localizationNumber)
		{
			return LocalizedText.MyInstance.GetLocalizedText(MyLocalization.MdbFileName, _cLocalizationDomain, (int)localizationNumber);
		}

		public CoderMaintenanceWindowManager(Context context)
		{
			this._defaultIcon = Resources.CoderMaintenance;
			this._defaultImage = Resources.CoderMaintenance.ToBitmap();
			this._currentContext = context;
			ValidationView touchScreenRight = TouchScreenServiceManager.MyInstance.GetTouchScreenRight();
			this.UseTouchScreenExtension = (touchScreenRight == null) || touchScreenRight.Value;
			this.TitleIcon = this._defaultIcon;
			this.TitleText = FindMessage(LocalizationEnum.TitleText);
			this.ControlHeader = String.Empty;
			this.DefinitionText = FindMessage(LocalizationEnum.DefinitionText);
			this.DefinitionImage = this._defaultImage;
			this.DialogResult = DialogResult.Cancel;
			IssuingDeviceCapabilityEnum issuingDeviceCapabilities = IssuingServiceManager.MyInstance.GetIssuingDeviceCapabilities();
			base.CleanThermoHeadEnabled = (issuingDeviceCapabilities & IssuingDeviceCapabilityEnum.CodingUnitThermalHeadClean) == IssuingDeviceCapabilityEnum.CodingUnitThermalHeadClean;
			base.TestThermoHeadEnabled = (issuingDeviceCapabilities & IssuingDeviceCapabilityEnum.CodingUnitThermalHeadTest) == IssuingDeviceCapabilityEnum.CodingUnitThermalHeadTest;
			if ((issuingDeviceCapabilities & IssuingDeviceCapabilityEnum.CodingUnitUpdate) == IssuingDeviceCapabilityEnum.CodingUnitUpdate)
			{
				ValidationView validationView = IssuingServiceManager.MyInstance.IsFirmwareUpdateAllowed(this._currentContext.Login);
				base.UpdateFirmwareEnabled = ((validationView != null) && validationView.Value);
			}
			else
			{
				base.UpdateFirmwareEnabled = false;
			}
			IssuingDeviceInformationView issuingDeviceInformationView = IssuingServiceManager.MyInstance.GetIssuingDeviceInformations();
			if (issuingDeviceInformationView != null)
			{
				base.DeviceSerialNumber = issuingDeviceInformationView.SerialNumber;
				base.DeviceVersion = issuingDeviceInformationView.VersionString;
			}
		}

		protected override void Dispose(Boolean disposing)
		{
			if (disposing)
			{
				if (this._defaultIcon != null)
				{
					this._defaultIcon.Dispose();
				}
				if (this._defaultImage != null)
				{
					this._defaultImage.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		public override void OnCleanThermoHead()
		{
			ValidationView validationView = IssuingServiceManager.MyInstance.CleanThermoHead();
			HelperClass.ShowValidationViewMessage(this, validationView);
		}

		public override void OnTestThermoHead()
		{
			ValidationView validationView = IssuingServiceManager.MyInstance.TestThermoHead();
			HelperClass.ShowValidationViewMessage(this, validationView);
		}

		public override void OnUpdateFirmware()
		{
			System.Collections.Generic.Dictionary<String, String> allowedExtensionsAndSubDevices = new System.Collections.Generic.Dictionary<String, String>();
			FirmwareUpdateView[] firmwareUpdatesAvailable = IssuingServiceManager.MyInstance.GetFirmwareUpdates(this._currentContext.Login);
			//
			// Initialize the 'OpenFileDialogEventArgs' object so that it will accept all the firmware files.
			//
			if ((firmwareUpdatesAvailable != null) && (firmwareUpdatesAvailable.Length > 0))
			{
				CashDeskPresentationLayer.OpenFileDialogEventArgs openFileDialogEventArgs = new Torvozo.CashDeskPresentationLayer.OpenFileDialogEventArgs();
				foreach (FirmwareUpdateView firmwareUpdateAvailable in firmwareUpdatesAvailable)
				{
					if (File.Exists(firmwareUpdateAvailable.Filename))
					{
						//
						// Assign the file path to open as a default just to show in the open dialog.
						//
						if (String.IsNullOrEmpty(openFileDialogEventArgs.FileName))
						{
							openFileDialogEventArgs.FileName = firmwareUpdateAvailable.Filename;
						}
						String allowedExtension = Path.GetExtension(firmwareUpdateAvailable.Filename);
						if (!allowedExtensionsAndSubDevices.ContainsKey(allowedExtension))
						{
							allowedExtensionsAndSubDevices.Add(allowedExtension, firmwareUpdateAvailable.SubDeviceId);
						}
						if (String.IsNullOrEmpty(openFileDialogEventArgs.Filter)
							|| !openFileDialogEventArgs.Filter.Contains(allowedExtension))
						{
							if (!String.IsNullOrEmpty(openFileDialogEventArgs.Filter))
							{
								openFileDialogEventArgs.Filter += '|';
							}
							openFileDialogEventArgs.Filter += '*' + Path.GetExtension(firmwareUpdateAvailable.Filename) + "|*" + Path.GetExtension(firmwareUpdateAvailable.Filename);
						}
					}
				}
				if (!String.IsNullOrEmpty(openFileDialogEventArgs.Filter))
				{
					openFileDialogEventArgs.Filter += '|';
				}
				openFileDialogEventArgs.Filter += FindMessage(LocalizationEnum.AllFiles) + "|*.*";
				this.OnOpenFileDialogRequired(openFileDialogEventArgs);
				if (openFileDialogEventArgs.DialogResult == DialogResult.OK)
				{
					StandardMessageBoxEventArgs standardMessageBoxEventArgs = new StandardMessageBoxEventArgs();
					standardMessageBoxEventArgs.Parameters.StandardMessageBoxIcon = StandardMessageBoxIcon.Question;
					standardMessageBoxEventArgs.Parameters.Caption = ApplicationServiceManager.MyInstance.GetApplicationTitle();
					if (standardMessageBoxEventArgs.Parameters.Caption == null)
					{
						standardMessageBoxEventArgs.Parameters.Caption = String.Empty;
					}
					standardMessageBoxEventArgs.Parameters.Text = String.Format(Torvozo.Internationalization.LocalizedText.StringConcatenationBrackets, FindMessage(LocalizationEnum.FirmwaresUpdateConfirmation) + '\n', (String.Format(Torvozo.Internationalization.LocalizedText.StringConcatenationColon, FindMessage(LocalizationEnum.Firmware), openFileDialogEventArgs.FileName)));
					standardMessageBoxEventArgs.Parameters.StandardMessageBoxButtons = StandardMessageBoxButtons.YesNo | StandardMessageBoxButtons.DefaultButton2;
					this.OnStandardMessageBoxRequired(standardMessageBoxEventArgs);
					if (standardMessageBoxEventArgs.Result == StandardMessageBoxButtons.Yes)
					{
						FirmwareUpdateView firmwareUpdateView = new FirmwareUpdateView();
						firmwareUpdateView.Filename = openFileDialogEventArgs.FileName;
						String subDeviceIdForExtension = null;
						if (allowedExtensionsAndSubDevices.TryGetValue(Path.GetExtension(openFileDialogEventArgs.FileName), out subDeviceIdForExtension)
							&& (subDeviceIdForExtension != null))
						{
							firmwareUpdateView.SubDeviceId = subDeviceIdForExtension;
						}
						AbortableTask abortableTask = new AbortableTask();
						abortableTask.WaitingFormMessage = FindMessage(LocalizationEnum.UpdatingCodingUnitFirmware) + " 0%";
						//
						// Run the firmware update on a separate 'Thread'.
						//
						FirmwareUpdateThreadHelper controlLaunch = new FirmwareUpdateThreadHelper(this._currentContext.Login, firmwareUpdateView, abortableTask);
						
						Thread firmwareUpdateThread = new Thread(controlLaunch.UpdateFirmware);
						controlLaunch.OwnerThread = firmwareUpdateThread;
						firmwareUpdateThread.CurrentCulture = Thread.CurrentThread.CurrentCulture;
						firmwareUpdateThread.CurrentUICulture = Thread.CurrentThread.CurrentUICulture;
						firmwareUpdateThread.Start();

						//
						// Show a Modal Waiting Form reporting the firmware update process progression.
						//
						this.OnWaitingFormRequired(new CashDeskPresentationLayer.WaitingFormEventArgs(abortableTask, controlLaunch.ReportProgressForFirmwareUpdate, 0, true, false));

						HelperClass.ShowValidationViewMessage(this, controlLaunch.ValidationView);
					}
				}
			}

		}

		private class FirmwareUpdateThreadHelper
		{
			private LoginView _login;
			private FirmwareUpdateView _firmware;
			private AbortableTask _abortableTask;
		
			public FirmwareUpdateThreadHelper(LoginView login, FirmwareUpdateView firmware, AbortableTask abortableTask)
			{
				this._login = login;
				this._firmware = firmware;
				this._abortableTask = abortableTask;
			}
			
			public Thread OwnerThread { get; set; }

			public ValidationView ValidationView { get; private set; }

			public void UpdateFirmware()
			{
				this.ValidationView = IssuingServiceManager.MyInstance.UpdateFirmware(this._login, this._firmware);
			}

			public void ReportProgressForFirmwareUpdate()
			{
				if (this.OwnerThread != null)
				{
					while (this.OwnerThread.IsAlive)
					{
						int progress = IssuingServiceManager.MyInstance.GetFirmwareUpdateProgress(this._login, this._firmware);
						this._abortableTask.UpdateWaitingForm(CoderMaintenanceWindowManager.FindMessage(LocalizationEnum.UpdatingCodingUnitFirmware) + " " + progress.ToString() + "%", progress);
						Thread.Sleep(1000);
					}
				}
			}
		}

		private enum LocalizationEnum
		{
			TitleText,
			DefinitionText,
			AllFiles,
			FirmwaresUpdateConfirmation,
			Firmware,
			UpdatingCodingUnitFirmware
		}
	}
}
#pragma warning restore 1591
