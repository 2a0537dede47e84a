/*
 * Builds and backs the main cash desk window for one login and shift. The constructor loads the
 * company, sale profile and user, creates or resumes a transaction with its customer and order,
 * and may end that transaction straight away if its operations already allow a logout. The display
 * properties rebuild their text from the shared current context and the service managers each time
 * they are read, reusing one cached CustomText per property. Paired wait and refresh-needed flags
 * hold back UpdateEnabledActions and UpdateActionPad during the constructor and during an action
 * button click, then replay them once. A set of blocker ids keeps the action pad disabled until
 * every blocker has been released.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.Helpers;
using Torvozo.Internationalization;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using LoginView = Torvozo.CashDeskServices.LoginView;
using TorvoZo.Resources;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskApplication
{
	internal partial class CashDeskWindowManager : CashDeskPresentationLayer.CashDeskWindowManager
	{
		#region Fields

		/// <summary>
		/// Colour copied onto the third current-operation line every time that property is read; it
		/// starts as the default control fore colour.
		/// </summary>
		private Color _currentOperationData3rdLineColor = Control.DefaultForeColor;

		#endregion

		#region Methods that are specific for CashDeskWindowManager in TorvozoCashDeskApplication

		/// <summary>
		/// Handles clicks raised by the action pad. Senders that are not an ActionButton are
		/// ignored. The action runs with refreshes held back, and the pad and enabled actions are
		/// refreshed once afterwards.
		/// </summary>
		private void CashDeskPad_ButtonClicked(object sender, EventArgs e)
		{
			if (sender is ActionButton)
			{
				// True only for the outermost click. A click that arrives while another is still
				// being handled leaves the outer click's flags alone, and only the outer click
				// replays the enabled-actions refresh.
				bool refreshFromUserAction = !_waitEnabledActionsRefreshFromUserAction;
				if (refreshFromUserAction)
				{
					_refreshEnabledActionsNeeded = false;
					_waitEnabledActionsRefreshFromUserAction = true;
				}

				// The action pad flag is not checked again in this handler, because
				// UpdateActionPad is called below in every case.
				_refreshActionPadNeeded = false;
				_waitActionPadRefreshFromActionButtonClick = true;

				ActionButton actionButton = (ActionButton)sender;
				
				HelperClass.DoActionGeneric(_currentContext.Login, this, this.CashDeskPad, actionButton);

				// The wait flag is cleared before the explicit UpdateActionPad call, so that call
				// runs with waiting turned off.
				_waitActionPadRefreshFromActionButtonClick = false;
	
				this.UpdateActionPad();

				if (refreshFromUserAction)
				{
					_waitEnabledActionsRefreshFromUserAction = false;
					// Replays UpdateEnabledActions only if the flag was set while the action ran.
					// The flag is then reset so a stale request does not carry over to the next
					// click.
					if (_refreshEnabledActionsNeeded)
					{
						this.UpdateEnabledActions(false);
						_refreshEnabledActionsNeeded = false;
					}
				}
			}
		}

		/// <summary>
		/// Converts the enum value to an int and uses it as the text key in the localization file
		/// named by MyLocalization.MdbFileName.
		/// </summary>
		private string FindMessage(LocalizationEnum localizationNumber)
		{
			return LocalizedText.MyInstance.GetLocalizedText(MyLocalization.MdbFileName, 0, (int)localizationNumber);
		}

		#endregion


		/// <summary>
		/// Field initializers run before the constructor body, so these defaults hold the date and
		/// time at which the instance was created.
		/// </summary>
		DateTime _lastSelectedValidityStartDate = DateTime.Today;
		TimeSpan _lastSelectedValidityStartTime = DateTime.Now.TimeOfDay;
		String _userName = String.Empty;
		Dictionary<String, String> _lastSelectedValuesInList = new Dictionary<string, string>();
		bool _displayShiftTurnover = true;
		string _capturedCardId = String.Empty;
		/// <summary>
		/// The logo and icon are fetched once, when the instance is created; ApplicationLogo and
		/// TitleIcon return these same instances every time.
		/// </summary>
		Image _applicationLogo = ApplicationServiceManager.MyInstance.GetApplicationLogoSmall();
		Icon _titleIcon = ApplicationServiceManager.MyInstance.GetApplicationIcon();
		bool _b2bEnabled = true;

		DateTime _lastTimestampGetServerNotifications = DateTime.Today;
		List<ServerNotificationView> _informationNotifications = new List<ServerNotificationView>();
		List<TransactionView> _transactionBatch = new List<TransactionView>();

		/// <summary>
		/// Only DoWork is wired, in the constructor; progress reporting and cancellation are turned
		/// off.
		/// </summary>
		BackgroundWorker _workerLoadApplicationAfterCashDeskOnShown = new BackgroundWorker();

		#region Fields which are used by properties

		String _informationDataMiddleLeft = String.Empty;
		String _informationDataBottom = String.Empty;
		String _informationDataMiddleRight = String.Empty;
		String _informationDataMiddleRightWhole = String.Empty;

		/// <summary>
		/// Created by its initializer, so the pad already exists when the constructor subscribes to
		/// its ButtonClicked event.
		/// </summary>
		ActionPad _cashDeskPad = new ActionPad();

		#endregion Fields which are used by properties

		/// <summary>
		/// Runs with _waitRefreshFromConstructor set. Steps: read rights, build the context, attach
		/// the click handler, create the transaction, restore its customer and order, refresh the
		/// displayed data, and possibly end the transaction. Refreshes requested along the way are
		/// replayed at the end.
		/// </summary>
		public CashDeskWindowManager(LoginView login, ShiftView shift)
		{
			// Entry and exit tracing are paired; the exit trace sits in the finally block, so it
			// is written even when construction throws.
			if (TraceHelper.UseMethodCallTracking)
			{
                TraceHelper.TraceMethodEntered(MethodBase.GetCurrentMethod());
			}
            try
            {
                ApplicationMustRestart = false;

                _workerLoadApplicationAfterCashDeskOnShown.WorkerReportsProgress = false;
                _workerLoadApplicationAfterCashDeskOnShown.WorkerSupportsCancellation = false;
                _workerLoadApplicationAfterCashDeskOnShown.DoWork += new DoWorkEventHandler(_workerLoadApplicationAfterCashDeskOnShown_DoWork);

                _waitRefreshFromConstructor = true;
                _waitEnabledActionsRefreshFromUserAction = false;
                _refreshEnabledActionsNeeded = false;

                _waitActionPadRefreshFromActionButtonClick = false;
                _refreshActionPadNeeded = false;

                ValidationView touchScreenRight = TouchScreenServiceManager.MyInstance.GetTouchScreenRight();
                // A missing touch-screen right counts as allowed. The empty-list right below is
                // the opposite: a null result there means not allowed.
                UseTouchScreenExtension = (touchScreenRight == null || touchScreenRight.Value);

                ValidationView emptyResult = ApplicationServiceManager.MyInstance.GetApplicationRight(ApplicationFunctionEnum.EmptyListOfData);
                _actionPadAllowEmptyListOfData = (emptyResult != null && emptyResult.Value);

                // A null login or shift is replaced by an empty view, so the later
                // _currentContext.Login and Shift dereferences do not meet null. The transaction
                // and product operation here are placeholders that are replaced further down.
                _currentContext = new Context(login ?? new LoginView(), shift ?? new ShiftView(), new TransactionView(), new ProductOperationView());
                _company = LoginServiceManager.MyInstance.GetCompany(_currentContext.Login, _currentContext.Login.CompanyId);
                _saleProfile = LoginServiceManager.MyInstance.GetSaleProfile(_currentContext.Login, _currentContext.Login.SaleProfileId);
                UserView userView = LoginServiceManager.MyInstance.GetUser(_currentContext.Login, _currentContext.Login.UserId);
                // If no user is found, _userName stays empty and Connection2ndLine keeps its
                // previous text.
                if (userView != null)
                {
                    _userName = userView.StringRepresentation;
                }

                UpdateInformationData(true, null, null);

                // Necessary to let user perform sales actions
                CashDeskPad.ButtonClicked += new EventHandler(CashDeskPad_ButtonClicked);

                // A null result from CreateTransaction is replaced by an empty TransactionView, so
                // Transaction is never null afterwards. The B2B customer is looked up only for a
                // transaction the service actually returned.
                _currentContext.Transaction = TransactionServiceManager.MyInstance.CreateTransaction(_currentContext.Login, _currentContext.Shift);
                if (_currentContext.Transaction == null)
                {
                    _currentContext.Transaction = new TransactionView();
                }
                else
                {
                    B2BCustomerView b2BCustomerView = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, _currentContext.Transaction.B2BCustomerId);

                    this.SetCurrent(b2BCustomerView, _currentContext, false);
                }

                // Restores the order linked to the transaction; an unknown order id is ignored.
                if (!String.IsNullOrEmpty(_currentContext.Transaction.OrderId))
                {
                    OrderView orderView = OrderServiceManager.MyInstance.GetOrder(_currentContext.Login, _currentContext.Transaction.OrderId);
                    if (orderView != null)
                    {
                        this.SetCurrent(orderView, true);
                    }
                }

                ShiftPreferenceView shiftResult = ShiftServiceManager.MyInstance.GetShiftPreference(_currentContext.Login, _currentContext.Shift);
                // Turnover is shown only when a preference exists and its DisplayTurnover is true.
                // InformationDataTopRight depends on this value, which is why the property change
                // is raised after it is set.
                _displayShiftTurnover = (shiftResult != null && shiftResult.DisplayTurnover);

                // Update the TopRight when there is something to display
                this.OnPropertyChanged(new PropertyChangedEventArgs("InformationDataTopRight"));

                this.UpdateContextWithPreferredData(PreferredDataEnum.All);
                this.UpdateCurrentOperation();

                this.UpdateOperationsToShowWithTransactionData();

                this.InitIssuing();

                _invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsForEndTransaction(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);

                // A transaction that already holds operations is ended at once when logout
                // validation passes or returns nothing.
                if ((_operationsToDisplay != null) && (_operationsToDisplay.Count > 0))
                {
                    ValidationView emptyTransaction = LogoutServiceManager.MyInstance.ValidateLogout(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                    if ((emptyTransaction == null) || (emptyTransaction.Value))
                    {
                        this.EndTransaction();

                        // The pad is refreshed here only while the end screen is showing and
                        // issuing is not yet done.
                        if (_showTransactionEnd && !IssuingManager.IsIssuingDone())
                        {
                            // The End must be displayed and the action pad must be updated
                            this.UpdateActionPad();
                        }
                    }
                }

                // Clears the wait flag before replaying, then performs each refresh that was
                // requested during construction once.
                _waitRefreshFromConstructor = false;
                if (_refreshEnabledActionsNeeded)
                {
                    this.UpdateEnabledActions(false);
                }

                if (_refreshActionPadNeeded)
                {
                    this.UpdateActionPad();
                }
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodBase.GetCurrentMethod());  
                }
            }
		}

		/// <summary>
		/// Reset to false at the start of the constructor; only code inside this class can change
		/// it.
		/// </summary>
		public bool ApplicationMustRestart
		{
			get;
			private set;
		}

		public override String InformationDataMiddleLeft
		{
			get
			{
				return _informationDataMiddleLeft;
			}
		}

		public override String InformationDataBottom
		{
			get
			{
				return _informationDataBottom;
			}
		}

		public override String InformationDataMiddleRight
		{
			get
			{
				return _informationDataMiddleRight;
			}
		}

		/// <summary>
		/// Queries the shift turnover from the service on every read. The result is the localized
		/// label, the colon text, a space, and the amount formatted in the main currency. When the
		/// turnover preference is off, the result is empty.
		/// </summary>
		public override String InformationDataTopRight
		{
			get
			{
				if (_displayShiftTurnover)
				{
					decimal shiftTurnover = ShiftServiceManager.MyInstance.GetShiftTurnoverInMainCurrency(_currentContext.Login, _currentContext.Shift);
					return FindMessage(LocalizationEnum.ShiftTurnover) + LocalizedText.Colon + " " + CurrencyServiceManager.MyInstance.Format(shiftTurnover, CurrencyServiceManager.MyInstance.GetMainCurrency(_currentContext.Login));
				}

				return String.Empty;
			}
		}

		/// <summary>
		/// Order voucher takes precedence. Otherwise an order-customization login, an adjustment
		/// login or a transaction with an order id all give OrderCustomization, and everything else
		/// gives Sale.
		/// </summary>
		public override LightsModeEnum LightsMode
		{
			get
			{
				if (_currentContext.ProductOperation.OrderVoucher)
				{
					return LightsModeEnum.OrderVoucher;
				}
				else if ((_currentContext.Login.LoginMode == LoginModeEnum.OrderCustomization) || (_currentContext.Login.LoginMode == LoginModeEnum.Adjustment) || (!String.IsNullOrEmpty(_currentContext.Transaction.OrderId)))
				{
					return LightsModeEnum.OrderCustomization;
				}

				return LightsModeEnum.Sale;
			}
		}

		public override String TitleText
		{
			get
			{
				return ApplicationServiceManager.MyInstance.GetApplicationTitle();
			}
		}

		public override Image ApplicationLogo
		{
			get
			{
				return _applicationLogo;
			}
		}

		public override Icon TitleIcon
		{
			get
			{
				return _titleIcon;
			}
		}

		/// <summary>
		/// The base values are read only when the cached text is first created; the text is rebuilt
		/// on every read. With season "S" and company "C" the result is "S  -  C". The separator is
		/// added only when both parts are present.
		/// </summary>
		public override CustomText Connection1stLine
		{
			get
			{
				if (_connection1stLine == null)
				{
					_connection1stLine = new CustomText(base.Connection1stLine.Font, base.Connection1stLine.Text, base.Connection1stLine.Color);
				}

				_connection1stLine.Text = LoginServiceManager.MyInstance.GetSeasonName(_currentContext.Login);
				if (_company != null && !String.IsNullOrEmpty(_company.StringRepresentation))
				{
					if (!String.IsNullOrEmpty(_connection1stLine.Text))
						_connection1stLine.Text += "  -  ";

					_connection1stLine.Text += _company.StringRepresentation;
				}
					
				return _connection1stLine;
			}
		}

		/// <summary>
		/// The text is overwritten only when a user name is known. It joins the base text and the
		/// name with the localized hyphen format, or uses the name alone when the base text is
		/// empty.
		/// </summary>
		public override CustomText Connection2ndLine
		{
			get
			{
				if (_connection2ndLine == null)
				{
					_connection2ndLine = new CustomText(base.Connection2ndLine.Font, base.Connection2ndLine.Text, base.Connection2ndLine.Color);
				}

				if (!String.IsNullOrEmpty(_userName))
				{
					string baseText = base.Connection2ndLine.Text;
					if (!String.IsNullOrEmpty(baseText))
						_connection2ndLine.Text = String.Format(LocalizedText.StringConcatenationHyphen, baseText, _userName);
					else
						_connection2ndLine.Text = _userName;
				}

				return _connection2ndLine;
			}
		}

		public override BindingList<Operation> Operations
		{
			get
			{
				return _operationsToDisplay;
			}
		}

		public override Operation SelectedOperation
		{
			get
			{
				return base.SelectedOperation;
			}
			// Changes are detected by Identifier, not by reference. Setting another object with
			// the same identifier does not refresh, while null to non-null and the reverse both
			// do.
			set
			{
				string oldId = (SelectedOperation == null ? null : SelectedOperation.Identifier);
				string newId = (value == null ? null : value.Identifier);
				
				base.SelectedOperation = value;

				if (oldId != newId)
					UpdateEnabledActions(true);
			}
		}

		public override bool ShowTransactionEnd
		{
			get
			{
				return _showTransactionEnd;
			}
		}

		/// <summary>
		/// Rebuilt on every read while the end screen is showing; otherwise the base label is
		/// returned unchanged. Layout: "-- ", then an optional " i/n - " order counter, the label,
		/// the transaction text, ": ", the amount, an optional " - " plus customer info, an
		/// optional order suffix, and " --". With order 2 of 5 it starts "--  2/5 - ".
		/// </summary>
		public override CustomText EndTransactionLabel
		{
			get
			{
				if (_endTransactionLabel == null)
				{
					_endTransactionLabel = new CustomText(base.EndTransactionLabel.Font, base.EndTransactionLabel.Text, base.EndTransactionLabel.Color);
				}

				if (ShowTransactionEnd)
				{
					_endTransactionLabel.Text = "-- ";
					if (_closingOrders)
					{
						_endTransactionLabel.Text += String.Format(" {0}/{1} - ", _ordersIndex, _ordersQuantity);
					}

					if (_currentContext.Login.LoginMode == LoginModeEnum.Adjustment)
						_endTransactionLabel.Text += FindMessage(LocalizationEnum.EndTransactionLabelAdjustment);
					else
						_endTransactionLabel.Text += FindMessage(LocalizationEnum.EndTransactionLabel);

					// The currency comes from the product operation, while the transaction is
					// reloaded from the service so the amount is current.
					CurrencyView currencyView = CurrencyServiceManager.MyInstance.GetCurrency(_currentContext.Login, _currentContext.ProductOperation.CurrencyId);
					TransactionView transactionView = TransactionServiceManager.MyInstance.GetTransaction(_currentContext.Login, _currentContext.Transaction.Id);
					if (transactionView != null)
					{
						if (!String.IsNullOrEmpty(transactionView.StringRepresentation))
						{
							_endTransactionLabel.Text += " " + transactionView.StringRepresentation;
						}

						_endTransactionLabel.Text += LocalizedText.Colon + " ";

						string endTransactionLabelSuffix = CurrencyServiceManager.MyInstance.Format(transactionView.Amount, currencyView);
						if (endTransactionLabelSuffix != null)
						{
							_endTransactionLabel.Text += endTransactionLabelSuffix;
						}

						if ((B2BCustomerInfo.Text != null) && (B2BCustomerInfo.Text != string.Empty))
						{
							_endTransactionLabel.Text += " - " + B2BCustomerInfo.Text;
						}

						// Outside order closing, or when the suffix is empty, the stored order
						// suffix is cleared. This happens only when the transaction was found.
						if (_closingOrders && !String.IsNullOrEmpty(_endOrderTransactionLabel))
						{
							_endTransactionLabel.Text += _endOrderTransactionLabel;
						}
						else
						{
							_endOrderTransactionLabel = null;
						}
					}

					_endTransactionLabel.Text += " --";

					return _endTransactionLabel;
				}

				return base.EndTransactionLabel;
			}
		}

		/// <summary>
		/// Calls both attribute services on every read. Non-empty values are joined with spaces,
		/// customer attributes first, then " - ", then transaction attributes, and the whole is
		/// trimmed and wrapped in parentheses. Customer values "A" and "B" with transaction value
		/// "T" give "(A B  - T)".
		/// </summary>
		public override CustomText B2BCustomerInfo
		{
			get
			{
				if (_b2BCustomerInfo == null)
				{
					_b2BCustomerInfo = new CustomText(base.B2BCustomerInfo.Font, base.B2BCustomerInfo.Text, base.B2BCustomerInfo.Color);
				}

				AttributeView[] attributeViews = B2BCustomerAdditionalDataServiceManager.MyInstance.GetB2BCustomerAttributes(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _b2bCustomer);

				string information = String.Empty;
				if ((attributeViews != null) && (attributeViews.Length > 0))
				{
					foreach (AttributeView attributeView in attributeViews)
					{
						if ((attributeView != null) && (attributeView.Value != null) && (attributeView.Value.ToString() != String.Empty))
						{
							information += attributeView.Value.ToString() + " ";
						}
					}
				}

				AttributeView[] transactionAttributes = TransactionAdditionalDataServiceManager.MyInstance.GetTransactionAttributes(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
				if ((transactionAttributes != null) && (transactionAttributes.Length > 0))
				{
					if (information != String.Empty)
					{
						information += " - ";
					}

					foreach (AttributeView transactionAttribute in transactionAttributes)
					{
						if ((transactionAttribute != null) && (transactionAttribute.Value != null) && (transactionAttribute.Value.ToString() != String.Empty))
						{
							information += transactionAttribute.Value.ToString() + " ";
						}
					}
				}

				if (information != String.Empty)
				{
					information = "(" + information.Trim() + ")";
				}

				// Without a customer, or a customer with no string representation, the text is
				// empty and the collected attributes are dropped.
				_b2BCustomerInfo.Text = _b2bCustomer != null && _b2bCustomer.StringRepresentation != null ? _b2bCustomer.StringRepresentation + " " + information : String.Empty;

				return _b2BCustomerInfo;
			}
		}

		public override CustomText TransactionAmountValue
		{
			get
			{
				if (_transactionAmountValue == null)
				{
					_transactionAmountValue = new CustomText(base.TransactionAmountValue.Font, base.TransactionAmountValue.Text, base.TransactionAmountValue.Color);
				}

				// The amount is held in the main currency. A null result from Format becomes an
				// empty string.
				string text = CurrencyServiceManager.MyInstance.Format(_transactionAmountInMainCurrency, CurrencyServiceManager.MyInstance.GetMainCurrency(_currentContext.Login));

				_transactionAmountValue.Text = text ?? String.Empty;

				return _transactionAmountValue;
			}
		}

		public override Image TransactionImage
		{
			get
			{
				return TransactionServiceManager.MyInstance.GetTransactionLogo(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
			}
		}

		public override CustomText CurrentOperationQuantity
		{
			get
			{
				if (_currentOperationQuantity == null)
				{
					_currentOperationQuantity = new CustomText(base.CurrentOperationQuantity.Font, base.CurrentOperationQuantity.Text, base.CurrentOperationQuantity.Color);
				}

				// int.MinValue marks a quantity that is not set, and it is shown as empty text.
				_currentOperationQuantity.Text = _currentContext.ProductOperation != null && _currentContext.ProductOperation.Quantity != int.MinValue ? _currentContext.ProductOperation.Quantity.ToString() : String.Empty;
				
				return _currentOperationQuantity;
			}
		}

		public override CustomText CurrentOperationData1stLine
		{
			get
			{
				if (_currentOperationData1stLine == null)
				{
					_currentOperationData1stLine = new CustomText(base.CurrentOperationData1stLine.Font, base.CurrentOperationData1stLine.Text, base.CurrentOperationData1stLine.Color);
				}

				if ((_currentContext != null) && (_currentContext.ProductOperation != null))
				{
					_currentOperationData1stLine.Text = _currentContext.ProductOperation.SecondaryShortStringRepresentation;
				}
				else
				{
					_currentOperationData1stLine.Text = String.Empty;
				}
			
				return _currentOperationData1stLine;
			}
		}

		public override CustomText CurrentOperationData2ndLine
		{
			get
			{
				if (_currentOperationData2ndLine == null)
				{
					_currentOperationData2ndLine = new CustomText(base.CurrentOperationData2ndLine.Font, base.CurrentOperationData2ndLine.Text, base.CurrentOperationData2ndLine.Color);
				}

				// The additional info is appended in parentheses: primary "P" with info "I" gives
				// "P (I)".
				if (!String.IsNullOrEmpty(_currentOperationData2ndLineAdditionalInfo))
				{
					_currentOperationData2ndLine.Text = _currentContext.ProductOperation.PrimaryShortStringRepresentation + " (" + _currentOperationData2ndLineAdditionalInfo + ")";
				}
				else
				{
					_currentOperationData2ndLine.Text = _currentContext.ProductOperation.PrimaryShortStringRepresentation;
				}
			
				return _currentOperationData2ndLine;
			}
		}

		public override CustomText CurrentOperationData3rdLine
		{
			get
			{
				if (_currentOperationData3rdLine == null)
				{
					_currentOperationData3rdLine = new CustomText(base.CurrentOperationData3rdLine.Font, base.CurrentOperationData3rdLine.Text, base.CurrentOperationData3rdLine.Color);
				}

				// Text and colour are both copied from fields on every read, so changing those
				// fields changes the display on the next read.
				_currentOperationData3rdLine.Text = _currentOperationData3rdLineText;
				_currentOperationData3rdLine.Color = _currentOperationData3rdLineColor;

				return _currentOperationData3rdLine;
			}
		}

		public override CustomText CurrentOperationData4thLine
		{
			get
			{
				if (_currentOperationData4thLine == null)
				{
					_currentOperationData4thLine = new CustomText(base.CurrentOperationData4thLine.Font, base.CurrentOperationData4thLine.Text, base.CurrentOperationData4thLine.Color);
				}

				// Shows the B2C customer's string representation, or empty text when there is no
				// customer.
				if (_b2cCustomer != null)
				{
					_currentOperationData4thLine.Text = _b2cCustomer.StringRepresentation;
				}
				else
				{
					_currentOperationData4thLine.Text = String.Empty;
				}
			
				return _currentOperationData4thLine;
			}
		}

		public override CustomText CurrentOperationUnitPrice
		{
			get
			{
				if (_currentOperationUnitPrice == null)
				{
					_currentOperationUnitPrice = new CustomText(base.CurrentOperationUnitPrice.Font, base.CurrentOperationUnitPrice.Text, base.CurrentOperationUnitPrice.Color);
				}

				_currentOperationUnitPrice.Text = _currentOperationUnitPriceText;

				return _currentOperationUnitPrice;
			}
		}

		public override CustomText CurrentOperationPrice
		{
			get
			{
				if (_currentOperationPrice == null)
				{
					_currentOperationPrice = new CustomText(base.CurrentOperationPrice.Font, base.CurrentOperationPrice.Text, base.CurrentOperationPrice.Color);
				}

				_currentOperationPrice.Text = _currentOperationPriceText;

				return _currentOperationPrice;
			}
		}

		public override bool CurrentOperationTypeIsSale
		{
			get
			{
				return base.CurrentOperationTypeIsSale;
			}
			// Acts only on a real change. It maps true to Sales and false to Refund on the current
			// product operation, then recalculates prices for the new sign.
			set
			{
				if (CurrentOperationTypeIsSale != value)
				{
					base.CurrentOperationTypeIsSale = value;

					_currentContext.ProductOperation.Type = value ? ProductOperationTypeEnum.Sales : ProductOperationTypeEnum.Refund;

					UpdateCurrentOperationPrices();
				}
			}
		}
		
		public override ActionPad CashDeskPad
		{
			get
			{
				return _cashDeskPad;
			}
		}

		public override TimeSpan DayChangeTimeSpan
		{
			get
			{
				// Only the hour, minute and second of TomorrowHour are used and its date part is
				// ignored: 04:30:00 on any day gives 4:30:00. Without a preference, the base value
				// is used.
				ValidityStartDatePreferenceView result = ProductOperationServiceManager.MyInstance.GetValidityStartDatePreference(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
				if (result != null)
				{
					DateTime tomorrowHour = result.TomorrowHour;
					return new TimeSpan(tomorrowHour.Hour, result.TomorrowHour.Minute, result.TomorrowHour.Second);
				}

				return base.DayChangeTimeSpan;
			}
		}

		public override int ChannelPadRefreshingIntervalInSeconds
		{
			get
			{
				// The preference is stored in minutes and converted to seconds: 5 gives 300.
				// Without preferences, the base value is used.
				PreferencesView preferences = PreferencesServiceManager.MyInstance.GetPreferences();
				if (preferences != null)
				{
					return preferences.CheckOnLineStatusInMinutes * 60;
				}

				return base.ChannelPadRefreshingIntervalInSeconds;
			}
		}

		public override List<Information> ServersStatus
		{
			get
			{
				return _lastGetServersStatus;	
			}
		}


		#region Events

		/// <summary>
		/// Raised with EventArgs.Empty when a transaction has been closed; nothing happens when no
		/// handler is attached.
		/// </summary>
		internal event EventHandler TransactionWasClosed;
		private void OnTransactionWasClosed()
		{
			if (TransactionWasClosed != null)
			{
				TransactionWasClosed(this, EventArgs.Empty);
			}
		}

		#endregion Events

		/// <summary>
		/// Passes false to the overload. The ShowWholeInformationDataStatusImage methods call the
		/// same overload with true.
		/// </summary>
		public override List<Information> GetServersStatus()
		{
			return GetServersStatus(false);
		}

		/// <summary>
		/// Returns null, not an empty list, when the service returns no counters. Otherwise it maps
		/// each counter to one Information, in order.
		/// </summary>
		public override List<Information> GetAdditionalInformations()
		{
			OnLineServiceShortView[] onLineServiceShortViews = OnLineServiceManager.MyInstance.GetCounters(_currentContext.Login);
			if (onLineServiceShortViews == null)
			{
				return null;
			}

			List<Information> onLineServiceStatus = new List<Information>();

			foreach (OnLineServiceShortView onLineServiceShortView in onLineServiceShortViews)
			{
				onLineServiceStatus.Add(new Information(onLineServiceShortView.Id, onLineServiceShortView.AvailabilityImage, onLineServiceShortView.StringRepresentation, onLineServiceShortView.AvailabilityString));
			}

			return onLineServiceStatus;
		}


		/// <summary>
		/// Each ShowWhole method calls its base method first, then shows the full text in a
		/// modal-style secondary window.
		/// </summary>
		public override void ShowWholeInformationDataMiddleLeft()
		{
			base.ShowWholeInformationDataMiddleLeft();
			this.ShowTextInInformationDataWindow(this.InformationDataMiddleLeft);
		}

		public override void ShowWholeInformationDataBottom()
		{
			base.ShowWholeInformationDataBottom();
			this.ShowTextInInformationDataWindow(this.InformationDataBottom);
		}

		/// <summary>
		/// Uses the stored whole text rather than InformationDataMiddleRight, which may hold a
		/// shorter form.
		/// </summary>
		public override void ShowWholeInformationDataMiddleRight()
		{
			base.ShowWholeInformationDataMiddleRight();
			this.ShowTextInInformationDataWindow(_informationDataMiddleRightWhole);
		}

		public override void ShowWholeInformationDataTopRight()
		{
			base.ShowWholeInformationDataTopRight();
			this.ShowTextInInformationDataWindow(this.InformationDataTopRight);
		}

		/// <summary>
		/// Status images A to D map to list positions 0 to 3; nothing is shown when the list has
		/// fewer entries.
		/// </summary>
		public override void ShowWholeInformationDataStatusImageA()
		{
			base.ShowWholeInformationDataStatusImageA();
			List<Information> onLineSericesStatus = this.GetServersStatus(true);
			if (onLineSericesStatus.Count > 0)
			{
				this.ShowTextInInformationDataWindow(onLineSericesStatus[0].ToString());
			}
		}

		public override void ShowWholeInformationDataStatusImageB()
		{
			base.ShowWholeInformationDataStatusImageB();
			List<Information> onLineSericesStatus = this.GetServersStatus(true);
			if (onLineSericesStatus.Count > 1)
			{
				this.ShowTextInInformationDataWindow(onLineSericesStatus[1].ToString());
			}
		}

		public override void ShowWholeInformationDataStatusImageC()
		{
			base.ShowWholeInformationDataStatusImageC();
			List<Information> onLineSericesStatus = this.GetServersStatus(true);
			if (onLineSericesStatus.Count > 2)
			{
				this.ShowTextInInformationDataWindow(onLineSericesStatus[2].ToString());
			}
		}

		public override void ShowWholeInformationDataStatusImageD()
		{
			base.ShowWholeInformationDataStatusImageD();
			List<Information> onLineSericesStatus = this.GetServersStatus(true);
			if (onLineSericesStatus.Count > 3)
			{
				this.ShowTextInInformationDataWindow(onLineSericesStatus[3].ToString());
			}
		}

		/// <summary>
		/// The window manager is disposed when the using block ends. Whatever handles
		/// SecondaryWindowRequired must therefore finish with it before the event returns.
		/// </summary>
		private void ShowTextInInformationDataWindow(string text)
		{
			using (InformationDataWindowManager informationDataWindowManager = new InformationDataWindowManager())
			{
				informationDataWindowManager.UseTouchScreenExtension = this.UseTouchScreenExtension;
				informationDataWindowManager.InformationText = text;
				OnSecondaryWindowRequired(new SecondaryWindowEventArgs(informationDataWindowManager, null));
			}
		}

		/// <summary>
		/// Ids of the operations that currently block user input; each id is stored at most once.
		/// </summary>
		List<Guid> _blockers = new List<Guid>();

		/// <summary>
		/// Records the id once. Only the first blocker, found while the pad is still enabled,
		/// disables the pad, shows the wait cursor and refreshes the enabled actions; later calls
		/// only add their id.
		/// </summary>
		private void BlockUserInteraction(Guid guid)
		{
			if (!_blockers.Contains(guid))
			{
				_blockers.Add(guid);
			}

			if (CashDeskPad.Enabled)
			{
				this.Cursor = Cursors.WaitCursor;
				CashDeskPad.Enabled = false;
				this.UpdateEnabledActions(false);
			}
		}

		/// <summary>
		/// Releasing an unknown id is ignored. The pad comes back only when no blockers remain:
		/// after blocking A and B, releasing A keeps it disabled and releasing B enables it.
		/// </summary>
		private void RestoreUserInteraction(Guid guid)
		{
			if (_blockers.Contains(guid))
			{
				_blockers.Remove(guid);
			}

			if (_blockers.Count == 0)
			{
				if (!CashDeskPad.Enabled)
				{
					// The pad is enabled first, so the following pad and action refreshes see it
					// as enabled; the cursor is reset last.
					CashDeskPad.Enabled = true;
					this.UpdateActionPad();
					this.UpdateEnabledActions(false);
					this.Cursor = Cursors.Default;
				}
			}
		}
	}
}
