/*
 * Opens modal configuration dialogs for the cash desk's devices and settings, and writes the
 * user's edits back through singleton service managers. Most Show methods follow the same path.
 * They save the cursor and show a wait cursor, then load a configuration view. When the
 * application allows it, they ask GetSettingsLevel for a level and reload at that level. They
 * build a remote or local header and raise OnSecondaryWindowRequired with a window manager. Only
 * on DialogResult.OK do they copy values into the view, save it and show the returned
 * ValidationView. ShowMoneyWindow records a money movement for the current login and shift, and
 * GetObjectsFromIds turns id strings into validated views through reflection.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Torvozo.Application;
using Torvozo.Services;
using Torvozo.CashDeskServices;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CRMApplication;

using TorvoZo.Windows.Forms;


namespace Torvozo.CashDeskApplication
{
	partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
	{
		#region Private functions
		/// <summary>
		/// Edits issuing configuration, including its media and print media lists, and can end by
		/// asking the user to close the application when the service reports a restart is needed.
		/// </summary>
		private void ShowIssuingConfiguration()
		{
			// The cursor in effect on entry is kept so it can be put back at the end, whichever
			// branch runs.
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			// The configuration at the default level is loaded first; it is passed to
			// GetSettingsLevel and is replaced only when level choice is allowed.
			IssuingConfigurationView issuingConfiguration = IssuingServiceManager.MyInstance.GetIssuingConfiguration();
			string deviceId = null;
			// allowChoice decides both whether a level is asked for and which header format is
			// built below; a null result is treated the same as false.
			ValidationView allowChoice = ApplicationServiceManager.MyInstance.IsApplicationConfigurationLevelChoiceAllowed();
			if (allowChoice != null && allowChoice.Value == true)
			{
				SettingsLevelEnum? settingsLevel = null;
				settingsLevel = GetSettingsLevel(issuingConfiguration, out deviceId);
				if (settingsLevel != null)
				{
					issuingConfiguration = IssuingServiceManager.MyInstance.GetIssuingConfiguration(settingsLevel.Value);
				}
				else
				{
					// A null level leaves the configuration null, so no dialog is opened and the
					// method only restores the cursor.
					issuingConfiguration = null;
				}
			}
			if (issuingConfiguration != null)
			{
				IssuingMediaConfigurationView[] contactlessConfigurations = issuingConfiguration.IssuingMediaConfigurations;
				IssuingMediaPrintConfigurationView[] printConfigurations = issuingConfiguration.IssuingMediaPrintConfigurations;

				string header = null;
				// deviceId comes from GetSettingsLevel's out parameter, so it is only set on this
				// path; when choice is not allowed it stays null and the local header is used
				// instead.
				if (allowChoice != null && allowChoice.Value == true)
				{
					header = HelperClass.FormatRemoteConfigurationHeader(issuingConfiguration, deviceId);
				}
				else
				{
					header = HelperClass.FormatLocalConfigurationHeader();
				}

				// The window manager is disposed when the using block ends, after all of its
				// results have been read.
				using (IssuingConfigurationWindowManager windowManager =
                           new IssuingConfigurationWindowManager(issuingConfiguration,
                               false, header))
				{
					// DialogResult is read right after this event returns, so the outcome depends
					// on the handler having shown the window before returning.
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));

					if (windowManager.DialogResult == DialogResult.OK)
					{
						// The view returned by the window manager replaces the loaded one, and its
						// two media lists are then filled from separate getters before the whole
						// view is saved.
						issuingConfiguration = windowManager.GetUpdatedIssuingConfigurationView();
						issuingConfiguration.IssuingMediaConfigurations = windowManager.GetUpdatedIssuingMediaConfigurations();
						issuingConfiguration.IssuingMediaPrintConfigurations = windowManager.GetUpdatedIssuingPrintMediaConfigurations();
						CashDeskLoadingValidationView valid = IssuingServiceManager.MyInstance.SetIssuingConfiguration(issuingConfiguration);
						// Only a non-empty message from the save is shown, as an information box;
						// a null result or empty message shows nothing.
						if (valid != null && !string.IsNullOrEmpty(valid.Message))
						{
							Torvozo.Application.HelperClass.ShowInformationMessageBox(this, valid.Message, string.Empty);
						}
						// The restart check is made after saving, and its message is shown before
						// the question so the user sees why a restart is asked for.
						ValidationView restartValidationView = IssuingServiceManager.MyInstance.IsRestartNeededAfterSetIssuingConfiguration();
						Torvozo.Application.HelperClass.ShowValidationViewMessage(this, restartValidationView);
						if (restartValidationView != null && restartValidationView.Value == true)
						{
							OneToOneRelationStruct closeNow =
								new OneToOneRelationStruct("CloseNow",
									FindMessage(LocalizationEnum.CloseNow));
							OneToOneRelationStruct stayInApplication =
								new OneToOneRelationStruct("StayInApplication",
									FindMessage(LocalizationEnum.StayInApplication));
							// closeNow is passed as the default choice, and the answer is matched
							// on RelatedObject, the "CloseNow" or "StayInApplication" key.
							OneToOneRelationStruct choice =
								Torvozo.Application.HelperClass.ShowQuestionMessageBox(this,
								FindMessage(LocalizationEnum.RestartIsNeeded), string.Empty,
								new List<OneToOneRelationStruct>(new OneToOneRelationStruct[2] { closeNow, stayInApplication }),
								closeNow);
							if (choice.RelatedObject == closeNow.RelatedObject)
							{
								// The restart flag is set before the close request is raised, so
								// whatever handles the close can already read it.
								this.ApplicationMustRestart = true;
								this.OnCloseWindowRequired(EventArgs.Empty);
							}
						}
                        // Preferred issuing media data is refreshed after every OK result,
                        // including when a close has just been requested.
                        UpdateContextWithPreferredData(PreferredDataEnum.IssuingMediaType);
                    }
				}
			}

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// The letter configuration dialog is handled entirely by CRMApplicationHelper; this method
		/// only wraps it with the wait cursor.
		/// </summary>
		private void ShowLetterConfiguration()
		{
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			CRMApplicationHelper.ShowLetterConfiguration(this);

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Trace configuration has no settings level choice and no header; only TraceLevel is
		/// copied back from the dialog.
		/// </summary>
		private void ShowTraceConfiguration()
		{
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			TraceConfigurationView traceConfiguration = TraceServiceManager.MyInstance.GetTraceConfiguration();
			if (traceConfiguration == null)
			{
				// The early return puts the saved cursor back first, since the final restore below
				// would be skipped.
				this.Cursor = currentCursor;
				return;
			}

			using (TraceConfigurationWindowManager windowManager = new TraceConfigurationWindowManager(traceConfiguration))
			{
				this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));
				if (windowManager.DialogResult == DialogResult.OK)
				{
					traceConfiguration.TraceLevel = windowManager.TraceLevel;
					ValidationView result = TraceServiceManager.MyInstance.SetTraceConfiguration(traceConfiguration);
					Torvozo.Application.HelperClass.ShowValidationViewMessage(this, result);
				}
			}

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Edits fiscal device settings; after OK the device is initialized with the new channel
		/// and id before anything is saved.
		/// </summary>
		private void ShowFiscalDeviceConfiguration()
		{
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			FiscalDeviceConfigurationView fiscalDeviceConfiguration = FiscalDeviceConfigurationServiceManager.MyInstance.GetFiscalDeviceConfiguration();
			string deviceId = null;
			ValidationView allowChoice = ApplicationServiceManager.MyInstance.IsApplicationConfigurationLevelChoiceAllowed();
			if (allowChoice != null && allowChoice.Value == true)
			{
				SettingsLevelEnum? settingsLevel = null;
				settingsLevel = GetSettingsLevel(fiscalDeviceConfiguration, out deviceId);
				if (settingsLevel != null)
				{
					fiscalDeviceConfiguration = FiscalDeviceConfigurationServiceManager.MyInstance.GetFiscalDeviceConfiguration(settingsLevel.Value);
				}
				else
				{
					fiscalDeviceConfiguration = null;
				}
			}
			if (fiscalDeviceConfiguration != null)
			{
				string header = null;
				if (allowChoice != null && allowChoice.Value == true)
				{
					header = HelperClass.FormatRemoteConfigurationHeader(fiscalDeviceConfiguration, deviceId);
				}
				else
				{
					header = HelperClass.FormatLocalConfigurationHeader();
				}

				// Unlike the other dialogs, this window manager also receives the current login.
				using (FiscalDeviceConfigurationWindowManager windowManager = new FiscalDeviceConfigurationWindowManager(fiscalDeviceConfiguration, this._currentContext.Login, header))
				{
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));
					if (windowManager.DialogResult == DialogResult.OK)
					{
						fiscalDeviceConfiguration.CommunicationChannel = windowManager.CommunicationChannel;
						fiscalDeviceConfiguration.DeviceId = windowManager.DeviceId;
						// The save runs only when initialization returns Value true; otherwise the
						// initialization result is the message shown and the configuration is not
						// stored.
						ValidationView result = FiscalDeviceConfigurationServiceManager.MyInstance.InitializeFiscalDevice(this._currentContext.Login, fiscalDeviceConfiguration);
						// result is dereferenced without a null check, unlike allowChoice above.
						if (result.Value)
						{
							result = FiscalDeviceConfigurationServiceManager.MyInstance.SetFiscalDeviceConfiguration(fiscalDeviceConfiguration);
						}
						Torvozo.Application.HelperClass.ShowValidationViewMessage(this, result);
					}
				}
			}

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Edits customer display settings; the device is initialized first and the configuration
		/// saved only if that succeeds.
		/// </summary>
		private void ShowCustomerDisplayConfiguration()
		{
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			CustomerDisplayConfigurationView customerDisplayConfiguration = CustomerDisplayConfigurationServiceManager.MyInstance.GetCustomerDisplayConfiguration();
			string deviceId = null;
			ValidationView allowChoice = ApplicationServiceManager.MyInstance.IsApplicationConfigurationLevelChoiceAllowed();
			if (allowChoice != null && allowChoice.Value == true)
			{
				SettingsLevelEnum? settingsLevel = null;
				settingsLevel = GetSettingsLevel(customerDisplayConfiguration, out deviceId);
				if (settingsLevel != null)
				{
					customerDisplayConfiguration = CustomerDisplayConfigurationServiceManager.MyInstance.GetCustomerDisplayConfiguration(settingsLevel.Value);
				}
				else
				{
					customerDisplayConfiguration = null;
				}
			}
			if (customerDisplayConfiguration != null)
			{
				string header = null;
				if (allowChoice != null && allowChoice.Value == true)
				{
					header = HelperClass.FormatRemoteConfigurationHeader(customerDisplayConfiguration, deviceId);
				}
				else
				{
					header = HelperClass.FormatLocalConfigurationHeader();
				}

				using (CustomerDisplayConfigurationWindowManager windowManager = new CustomerDisplayConfigurationWindowManager(customerDisplayConfiguration, header))
				{
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));
					// No values are copied back from the window manager here; the same view object
					// given to its constructor is what gets initialized and saved.
					if (windowManager.DialogResult == DialogResult.OK)
					{
						ValidationView result = CustomerDisplayConfigurationServiceManager.MyInstance.InitializeCustomerDisplay(this._currentContext.Login, customerDisplayConfiguration);
						if (result.Value)
						{
							result = CustomerDisplayConfigurationServiceManager.MyInstance.SetCustomerDisplayConfiguration(customerDisplayConfiguration);
						}
						Torvozo.Application.HelperClass.ShowValidationViewMessage(this, result);
					}
				}
			}

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Edits payment terminal settings; channel and device id are copied back and saved
		/// directly, with no initialization step.
		/// </summary>
		private void ShowPaymentTerminalConfiguration()
		{
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			PaymentTerminalConfigurationView paymentTerminalConfiguration = PaymentTerminalConfigurationServiceManager.MyInstance.GetPaymentTerminalConfiguration();
			string deviceId = null;
			ValidationView allowChoice = ApplicationServiceManager.MyInstance.IsApplicationConfigurationLevelChoiceAllowed();
			if (allowChoice != null && allowChoice.Value)
			{
				SettingsLevelEnum? settingsLevel = null;
				settingsLevel = GetSettingsLevel(paymentTerminalConfiguration, out deviceId);
				if (settingsLevel != null)
				{
					paymentTerminalConfiguration = PaymentTerminalConfigurationServiceManager.MyInstance.GetPaymentTerminalConfiguration(settingsLevel.Value);
				}
				else
				{
					paymentTerminalConfiguration = null;
				}
			}
			if (paymentTerminalConfiguration != null)
			{
				string header = null;
				if (allowChoice != null && allowChoice.Value == true)
				{
					header = HelperClass.FormatRemoteConfigurationHeader(paymentTerminalConfiguration, deviceId);
				}
				else
				{
					header = HelperClass.FormatLocalConfigurationHeader();
				}

				using (PaymentTerminalConfigurationWindowManager windowManager = new PaymentTerminalConfigurationWindowManager(paymentTerminalConfiguration, header))
				{
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));
					if (windowManager.DialogResult == DialogResult.OK)
					{
						paymentTerminalConfiguration.CommunicationChannel = windowManager.CommunicationChannel;
						paymentTerminalConfiguration.DeviceId = windowManager.DeviceId;
						ValidationView result = PaymentTerminalConfigurationServiceManager.MyInstance.SetPaymentTerminalConfiguration(paymentTerminalConfiguration);
						Torvozo.Application.HelperClass.ShowValidationViewMessage(this, result);
					}
				}
			}

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Edits receipt configuration and then refreshes the invoice reports used at the end of a
		/// transaction.
		/// </summary>
		private void ShowReceiptConfiguration()
		{
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			ReceiptConfigurationView receiptConfiguration = ReceiptConfigurationServiceManager.MyInstance.GetReceiptConfiguration();
			string deviceId = null;
			ValidationView allowChoice = ApplicationServiceManager.MyInstance.IsApplicationConfigurationLevelChoiceAllowed();
			if (allowChoice != null && allowChoice.Value == true)
			{
				SettingsLevelEnum? settingsLevel = null;
				settingsLevel = GetSettingsLevel(receiptConfiguration, out deviceId);
				if (settingsLevel != null)
				{
					receiptConfiguration = ReceiptConfigurationServiceManager.MyInstance.GetReceiptConfiguration(settingsLevel.Value);
				}
				else
				{
					receiptConfiguration = null;
				}
			}
			if (receiptConfiguration != null)
			{
				string header = null;
				if (allowChoice != null && allowChoice.Value == true)
				{
					header = HelperClass.FormatRemoteConfigurationHeader(receiptConfiguration, deviceId);
				}
				else
				{
					header = HelperClass.FormatLocalConfigurationHeader();
				}

				using (ReceiptConfigurationWindowManager windowManager = new ReceiptConfigurationWindowManager(receiptConfiguration, header))
				{
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));
					if (windowManager.DialogResult == DialogResult.OK)
					{
						// Automatic and on-demand receipt lists and the comment are all replaced
						// with the dialog's values before saving.
						receiptConfiguration.AutomaticReceipts = windowManager.GetAutomaticConfigurations();
						receiptConfiguration.OnDemandReceipts = windowManager.GetOnDemandConfigurations();
                        receiptConfiguration.Comment = windowManager.Comment;
						ValidationView result = ReceiptConfigurationServiceManager.MyInstance.SetReceiptConfiguration(receiptConfiguration);
						Torvozo.Application.HelperClass.ShowValidationViewMessage(this, result);
						// The reports are reloaded for the current login, shift and transaction
						// after every OK result, whether or not the save succeeded.
						this._invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsForEndTransaction(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction);
					}
				}
			}

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Edits e-mail sending settings; all seven fields shown are copied from the dialog into
		/// the view before it is saved.
		/// </summary>
		private void ShowEMailConfiguration()
		{
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			EMailConfigurationView eMailConfiguration = EMailServiceManager.MyInstance.GetEMailConfiguration();
			string deviceId = null;
			ValidationView allowChoice = ApplicationServiceManager.MyInstance.IsApplicationConfigurationLevelChoiceAllowed();
			if (allowChoice != null && allowChoice.Value == true)
			{
				SettingsLevelEnum? settingsLevel = null;
				settingsLevel = GetSettingsLevel(eMailConfiguration, out deviceId);
				if (settingsLevel != null)
				{
					eMailConfiguration = EMailServiceManager.MyInstance.GetEMailConfiguration(settingsLevel.Value);
				}
				else
				{
					eMailConfiguration = null;
				}
			}
			if (eMailConfiguration != null)
			{
				string header = null;
				if (allowChoice != null && allowChoice.Value == true)
				{
					header = HelperClass.FormatRemoteConfigurationHeader(eMailConfiguration, deviceId);
				}
				else
				{
					header = HelperClass.FormatLocalConfigurationHeader();
				}

				using (EMailConfigurationWindowManager windowManager = new EMailConfigurationWindowManager(eMailConfiguration, header))
				{
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));
					if (windowManager.DialogResult == DialogResult.OK)
					{
						eMailConfiguration.ShipperAddress = windowManager.ShipperAddress;
						eMailConfiguration.SMTPServerAddress = windowManager.SMTPServerAddress;
						eMailConfiguration.SMTPPortNumber = windowManager.SMTPPortNumber;
						eMailConfiguration.Login = windowManager.Login;
						eMailConfiguration.Password = windowManager.Password;
						eMailConfiguration.UseSSLEncryption = windowManager.UseSSLEncryption;
						eMailConfiguration.FeedbackEMailAddress = windowManager.FeedbackEMailAddress;
						ValidationView result = EMailServiceManager.MyInstance.SetEMailConfiguration(eMailConfiguration);
						Torvozo.Application.HelperClass.ShowValidationViewMessage(this, result);
					}
				}
			}

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Cash desk preferences are edited without a settings level choice or header; the three
		/// values shown are copied back and saved.
		/// </summary>
		private void ShowCashDeskPreferences()
		{
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			PreferencesView preferences = PreferencesServiceManager.MyInstance.GetPreferences();
			if (preferences != null)
			{
				using (PreferencesWindowManager windowManager = new PreferencesWindowManager(preferences))
				{
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));
					if (windowManager.DialogResult == DialogResult.OK)
					{
						preferences.CheckOnLineStatusInMinutes = windowManager.CheckOnLineStatusInMinutes;
						preferences.DeadlineBeforeProductionInMinutes = windowManager.DeadlineBeforeProductionInMinutes;
						preferences.IsDynamicPricing = windowManager.IsDynamicPricing;
						ValidationView result = PreferencesServiceManager.MyInstance.SetPreferences(preferences);
						Torvozo.Application.HelperClass.ShowValidationViewMessage(this, result);
					}
				}
			}

			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Records a deposit, paid-out, opening float or closing float for the current cash desk.
		/// Unlike the other methods, it sets the default cursor on entry and leaves a wait cursor
		/// on exit, instead of restoring a saved cursor.
		/// </summary>
		private void ShowMoneyWindow(MoneyActionEnum moneyAction)
		{
			this.Cursor = Cursors.Default;
			// The dialog only opens when a cash desk is found for the current login, because its
			// Id is needed for the movement.
			ShortView cashDesk = CashDeskServices.LoginServiceManager.MyInstance.GetCashDesk(this._currentContext.Login);
			if (cashDesk != null)
			{
				using (MoneyWindowManager windowManager = new MoneyWindowManager(this._currentContext, moneyAction))
				{
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));
					if (windowManager.DialogResult == DialogResult.OK)
					{
						// Translates the presentation-layer movement type to the services enum
						// case by case; a value with no matching case keeps the enum's default
						// value.
						CashDeskServices.MoneyMovementTypeEnum moneyMovementTypeInServices = default(CashDeskServices.MoneyMovementTypeEnum);
						switch (windowManager.MoneyMovementType)
						{
							case (CashDeskPresentationLayer.MoneyMovementTypeEnum.Deposit):
							{
								moneyMovementTypeInServices = CashDeskServices.MoneyMovementTypeEnum.Deposit;
								break;
							}
							case CashDeskPresentationLayer.MoneyMovementTypeEnum.Paid:
							{
								moneyMovementTypeInServices = CashDeskServices.MoneyMovementTypeEnum.Paid;
								break;
							}
							case CashDeskPresentationLayer.MoneyMovementTypeEnum.OpeningFloat:
							{
								moneyMovementTypeInServices = CashDeskServices.MoneyMovementTypeEnum.OpeningFloat;
								break;
							}
							case CashDeskPresentationLayer.MoneyMovementTypeEnum.ClosingFloat:
							{
								moneyMovementTypeInServices = CashDeskServices.MoneyMovementTypeEnum.ClosingFloat;
								break;
							}
						}
						// The movement is stamped with the local time at which OK is handled, not
						// the time the dialog opened.
						MoneyMovementView moneyMovement = new MoneyMovementView(cashDesk.Id, DateTime.Now, windowManager.Amount, moneyMovementTypeInServices);
						moneyMovement.Comment = windowManager.Comment;
						ValidationView result = CashDeskServices.MoneyServiceManager.MyInstance.AddMoneyMovement(this._currentContext.Login, this._currentContext.Shift, moneyMovement);
						Torvozo.Application.HelperClass.ShowValidationViewMessage(this, result);
					}
				}
			}
			this.Cursor = Cursors.WaitCursor;
		}

		/// <summary>
		/// Passes a secondary window request from the payment window manager on to this manager's
		/// own subscribers.
		/// </summary>
		private void PaymentWindowManager_SecondaryWindowRequired(object sender, SecondaryWindowEventArgs e)
		{
			this.OnSecondaryWindowRequired(e);
		}

		/// <summary>
		/// Passes a message box request from the payment window manager on to this manager's own
		/// subscribers.
		/// </summary>
		private void PaymentWindowManager_StandardMessageBoxRequired(object sender, StandardMessageBoxEventArgs e)
		{
			this.OnStandardMessageBoxRequired(e);
		}

		/// <summary>
		/// Resolves ids to views by calling getMethodName(login, id) on serviceManager through
		/// reflection, then keeps each result only if validateObjectMethodName, called with the
		/// extra parameters followed by the object, returns a ValidationView with Value true. For
		/// example, ids {"A", "$NONE$", ""} fetch and validate A, add a null for "$NONE$" and skip
		/// the empty id, giving [A, null] when A passes.
		/// </summary>
		private BaseView[] GetObjectsFromIds(string[] ids, object serviceManager, string getMethodName, string validateObjectMethodName, object[] validateObjectMethodAdditionalParameters)
		{
			// Null or empty input returns null rather than an empty array.
			if (ids == null || ids.Length == 0)
			{
				return null;
			}
			List<BaseView> objs = new List<BaseView>(ids.Length);
			foreach (string id in ids)
			{
				if (!string.IsNullOrEmpty(id))
				{
					// The "$NONE$" marker adds a null entry without calling the service.
					if (id == "$NONE$")
					{
						objs.Add(null);
						continue;
					}
					// Type.GetMethod(string) finds public methods by name only; if the name is not
					// found, the whole call returns null and drops items already collected.
					System.Reflection.MethodInfo getMethod = serviceManager.GetType().GetMethod(getMethodName);
					if (getMethod == null)
					{
						return null;
					}
					object obj = getMethod.Invoke(serviceManager, new object[] { _currentContext.Login, id });
					if (obj != null)
					{
						// The validation method is looked up only when the fetch returned an
						// object; a null fetch result is skipped silently.
						System.Reflection.MethodInfo validateObjectMethod = serviceManager.GetType().GetMethod(validateObjectMethodName);
						if (validateObjectMethod == null)
						{
							return null;
						}
						// The extra parameters come first and the fetched object is appended last.
						// ArrayList's constructor throws on a null collection, so an array must be
						// passed even when it is empty.
						System.Collections.ArrayList parameters = new System.Collections.ArrayList(validateObjectMethodAdditionalParameters);
						parameters.Add(obj);
						object result =
							validateObjectMethod.Invoke(serviceManager,
							parameters.ToArray());
						// Objects that fail validation or are not BaseView instances are dropped
						// without any message.
						if (obj is BaseView && result is ValidationView && ((ValidationView)result).Value == true)
						{
							objs.Add((BaseView)obj);
						}
					}
				}
			}
			// Returns null when nothing was kept; a list holding only "$NONE$" nulls has a
			// non-zero count and is returned as an array of nulls.
			if (objs != null && objs.Count > 0)
			{
				return objs.ToArray();
			}
			return null;
		}
		#endregion
	}
}
