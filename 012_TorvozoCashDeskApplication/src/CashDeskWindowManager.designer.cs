#pragma warning disable 1591

namespace Torvozo.CashDeskApplication
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing;
	using System.Drawing.Printing;
	using System.Windows.Forms;
	using CrystalDecisions.CrystalReports.Engine;
	using CrystalDecisions.Shared;
	using Torvozo.Application;
	using Torvozo.CashDeskApplication.Properties;
	using Torvozo.CashDeskPresentationLayer;
	using Torvozo.CashDeskServices;
	using Torvozo.CRMApplication;
	using Torvozo.Helpers;
	using Torvozo.Internationalization;
	using Torvozo.PresentationLayer;
	using Torvozo.Services;
	using TorvoZo.Windows.Forms;

	internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
	{
		private SettingsLevelEnum? GetSettingsLevel(ConfigurationView currentConfiguration, out string additionalStringRepresentation)
		{
			additionalStringRepresentation = null;
			SecondaryWindowManager secondaryWindowManager = null;
			if (currentConfiguration is IssuingConfigurationView)
			{
				secondaryWindowManager = new IssuingConfigurationWindowManager();
			}
			else if (currentConfiguration is FiscalDeviceConfigurationView)
			{
				secondaryWindowManager = new FiscalDeviceConfigurationWindowManager();
			}
			else if (currentConfiguration is CustomerDisplayConfigurationView)
			{
				secondaryWindowManager = new CustomerDisplayConfigurationWindowManager();
			}
			else if (currentConfiguration is PaymentTerminalConfigurationView)
			{
				secondaryWindowManager = new PaymentTerminalConfigurationWindowManager();
			}
			else if (currentConfiguration is ReceiptConfigurationView)
			{
				secondaryWindowManager = new ReceiptConfigurationWindowManager();
			}
			else if (currentConfiguration is EMailConfigurationView)
			{
				secondaryWindowManager = new EMailConfigurationWindowManager();
			}
			if (currentConfiguration == null || secondaryWindowManager == null)
			{
				return null;
			}
			ListItemView generalListItemView = new ListItemView(SettingsLevelEnum.General.ToString(), FindMessage(LocalizationEnum.ConfigurationLevelGeneral));
			ListItemView cashDeskListItemView = new ListItemView(SettingsLevelEnum.CashDesk.ToString(), FindMessage(LocalizationEnum.ConfigurationLevelCashDesk));
			ShortView myCashDesk = LoginServiceManager.MyInstance.GetCashDesk(_currentContext.Login);
			if (myCashDesk != null)
			{
				cashDeskListItemView.StringRepresentation += " " + myCashDesk.StringRepresentation;
			}
			ListItemView[] listItemsView = new[]
			{
				generalListItemView,
				cashDeskListItemView,
			};
			ListAttributeTypeView listAttributeTypeView = new ListAttributeTypeView();
			listAttributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.MultiChoice;
			if (currentConfiguration != null && currentConfiguration.Level == SettingsLevelEnum.General)
			{
				listAttributeTypeView.DefaultValue = generalListItemView;
			}
			else
			{
				listAttributeTypeView.DefaultValue = cashDeskListItemView; 
			}
			listAttributeTypeView.List = listItemsView;
			listAttributeTypeView.MultiSelectionAuthorized = false;
			listAttributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.ConfigurationLevel);
			listAttributeTypeView.ValueOutsideList = null;
			listAttributeTypeView.ValueOutsideListAuthorized = false;
			SettingsLevelEnum? returnValue = null;
			using (IListDataControlManager listDataControlManager = HelperClass.GetListAttributeTypeViewControlManager(listAttributeTypeView))
			{
				using (ControlListData controlListData = new ControlListData(listDataControlManager))
				{
					secondaryWindowManager.Size = PresentationLayerHelper.cSecondaryWindowBigSize;
					SecondaryWindowEventArgs secondaryWindowEventArgs = new SecondaryWindowEventArgs(secondaryWindowManager, controlListData);
					OnSecondaryWindowRequired(secondaryWindowEventArgs);
					if (secondaryWindowManager.DialogResult == DialogResult.OK)
					{
						if (listDataControlManager.Value != null && listDataControlManager.Value is ListItem)
						{
							string identifier = ((ListItem)listDataControlManager.Value).Id;
							if (identifier == SettingsLevelEnum.General.ToString())
							{
								returnValue = SettingsLevelEnum.General;
							}
							else if (identifier == SettingsLevelEnum.CashDesk.ToString())
							{
								returnValue = SettingsLevelEnum.CashDesk;
								if (myCashDesk != null)
								{
									additionalStringRepresentation = myCashDesk.StringRepresentation;
								}
							}
						}
					}
				}
			}
			secondaryWindowManager.Dispose();
			return returnValue;
		}

		private List<Information> GetServersStatus(bool withServersStatusUpdate)
		{
			Cursor lastCursor = null;
			if (withServersStatusUpdate)
			{
				lastCursor = Cursor;
				Cursor = Cursors.WaitCursor;
			}
			OnLineServiceShortView[] onLineServicesShortView = OnLineServiceManager.MyInstance.GetServers(_currentContext.Login);
			if (withServersStatusUpdate)
			{
				Cursor = lastCursor;
			}
			if (onLineServicesShortView == null)
			{
				return null;
			}
			List<Information> currentServersStatus = new List<Information>();
			foreach (OnLineServiceShortView onLineServiceShortView in onLineServicesShortView)
			{
				currentServersStatus.Add(new Information(onLineServiceShortView.Id, onLineServiceShortView.AvailabilityImage, onLineServiceShortView.AvailabilityString));
			}
			if (_lastGetServersStatus == null)
			{
				_lastGetServersStatus = currentServersStatus;
				return currentServersStatus;
			}
			bool hasChanged = false;
			foreach (Information newServerStatus in currentServersStatus)
			{
				foreach (Information oldServerStatus in _lastGetServersStatus)
				{
					if (oldServerStatus.Identifier == newServerStatus.Identifier)
					{
						if (oldServerStatus.Value != newServerStatus.Value
							|| oldServerStatus.Image != newServerStatus.Image)
						{
							hasChanged = true;
							break;
						}
					}
				}
				if (hasChanged)
				{
					break;
				}
			}
			_lastGetServersStatus = currentServersStatus;
			if (hasChanged)
			{
				if (withServersStatusUpdate)
				{
					OnPropertyChanged(new PropertyChangedEventArgs("ServersStatus"));
				}
			}
			return currentServersStatus;
		}

		private enum DateMode
		{
			Today,
			Tomorrow,
			TomorrowAndBlocked,
			SpecificDate,
			SpecificDateAndBlocked,
			Hidden,
			Tomorrow2
		}

		private enum DepositMode
		{
			None,
			Deposit,
			DepositAndBlocked
		}

		private enum FrontalFeedingMode
		{
			None,
			FrontalFeeding,
			FrontalFeedingAndBlocked
		}

		private enum LocalizationEnum
		{
			InvalidUser = 1,
			ShiftClosingButtonYes = 2,
			ShiftClosingButtonNo = 3,
			ShiftClosingMessageQuestion = 4,
			ShiftClosingSuccess = 5,
			InvalidDataCarrier = 6,
			ShiftAdjustment = 7,
			Deposit = 8,
			ShiftClosingHeaderOpenDate = 9,
			ShiftClosingHeaderAccountingDate = 10,
			QuantityThreshold = 11,
			Quantity = 12,
			Supervisor = 13,
			InvalidSupervisor = 14,
			ReportInvoiceTitle = 15,
			EndTransactionLabel = 18,
			EndTransactionLabelAdjustment = 19,
			TransactionAttributeGuaranteeTitleBar = 20,
			TransactionAttributeGuaranteeDefinition = 21,
			HeaderSelection = 22,
			HeaderCapture = 23,
			NoB2CCustomerFound = 24,
			OrderCapture = 25,
			OrderInvoicePrinting = 26,
			OrdersClose = 28,
			OrderClose = 29,
			OrderPaymentsClose = 30,
			OrderPaymentClose = 31,
			OrderEndLabel = 32,
			OrderPaymentEndLabel = 33,
			B2BCustomersAreNotCompatible = 36,
			ShiftTurnover = 37,
			IssuingMustBeDone = 38,
			AskForCancellingIssuingErrors = 39,
			AskForCancellingTransactionWithPayments = 40,
			AskForNegativeSales = 41,
			B2BCustomerIsMandatory = 44,
			ErrorPrinter = 45,
			ShiftExitMessageQuestion = 48,
			SaveExitButtonLabel = 49,
			ExitButtonLabel = 50,
			CancelButtonLabel = 51,
			WithMandatoryAdditionalProductsPrices = 52,
			GlossaryDefinitionForVariableText = 56,
			SingularTextForVariableText = 57,
			RestartIsNeeded = 58,
			CloseNow = 59,
			StayInApplication = 60,
			SoftwareUpdateAvailable = 61,
			NoSoftwareUpdateAvailable = 62,
			RecyclingWaitingMessage = 63,
			RecycledDataCarriers = 64,
			FeedbackSubject = 66,
			CannotUpdateApplicationNowTransactionMustBeFinished = 67,
			OrderVoucherCapture = 68,
			LockApplicationButtonLabel = 69,
			UnlockApplicationButtonLabel = 70,
			LockedApplicationMessage = 71,
			NoAvailableReport = 72,
			NotificationWarning = 73,
			NotificationError = 74,
			NotificationValidity = 75,
			ConfigurationLevel = 76,
			ConfigurationLevelGeneral = 78,
			ConfigurationLevelCashDesk = 79,
			NoProductOperationsFound = 80,
		}

		[Flags]
		private enum PreferredDataEnum
		{
			All = 0,
			None = All,
			Quantity = 0x0001,
			Date = 0x0002,
			B2CCustomer = 0x0004,
			B2BCustomer = 0x0008,
			Currency = 0x0010,
			Catalog = 0x0020,
			PriceCategory = 0x0040,
			Product = 0x0080,
			ProductCategory = 0x0100,
			ValidityCategory = 0x0200,
			ConsumerCategory = 0x0400,
			DataCarrierMode = 0x0800,
			CashDeskPad = 0x1000,
			IssuingMediaType = 0x2000,
			FavoriteCustomPad = 0x4000,
			CurrentActionType = 0x8000
		}

		private enum TicketMediumTypeMode
		{
			Keycard,
			KeycardAndBlocked,
			Barcode,
			BarcodeAndBlocked,
			Swatch,
			SwatchAndBlocked
		}

		private enum TimeMode
		{
			Now,
			SpecificTime,
			SpecificTimeAndBlocked,
			Hidden
		}
	}
}

#pragma warning restore 1591
