/*
 * Handles the cash desk's end-of-transaction flow, the server notification check, the issuing
 * follow-up timer and switching between cashier and supervisor logins. MakeNewTransaction closes
 * the current transaction through the transaction service and opens a replacement. It then
 * advances order closing, produces letters and batch invoices, and cancels partly issued paused
 * sales of the old transaction after copying its customer and attributes. A 500 ms follow-up timer
 * polls IssuingManager and, once issuing is done after a new-transaction request, calls
 * MakeNewTransaction and optionally invoices the old transaction. CheckServerNotifications runs
 * from a 10 second timer and after each transaction; it shows error and fatal notices in message
 * boxes and keeps the rest for the information area. Supervisor mode swaps _currentContext.Login
 * and keeps the cashier login in _cashierLogin until DisconnectSupervisor reopens the shift with
 * it.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.Windows.Forms;
using TorvoZo.Windows.Forms;
using Torvozo.Internationalization;
using Torvozo.Services;
using Torvozo.CashDeskServices;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.Application;
using Torvozo.Helpers;
using Torvozo.CRMApplication;
using TorvoZo.Resources;
using LoginView = Torvozo.CashDeskServices.LoginView;


namespace Torvozo.CashDeskApplication
{
    /// <summary>
    /// The class representing the CashDeskWindowManager
    /// </summary>
    internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
    {
        /// <summary>
        /// Closes the current transaction and replaces it with a new one from the service, falling
        /// back to an empty TransactionView when the service returns null. When the close is
        /// rejected, the old transaction is cancelled instead. The rest of the method advances or
        /// ends order closing, cancels partly issued paused sales of the old transaction, and ends
        /// with OnTransactionWasClosed and a notification check.
        /// </summary>
        private void MakeNewTransaction()
        {
            TransactionView oldTransaction;
            
            // While orders are being closed, each transaction is collected so that invoice reports
            // can later be produced for the whole batch in one pass.
            if (_closingOrders)
            {
                _transactionBatch.Add(_currentContext.Transaction);
            }

            // Save the old transaction

            oldTransaction = _currentContext.Transaction;

            // oldTransaction, captured just above, keeps the closed transaction reachable after
            // the context receives its replacement, because its operations and attributes are read
            // again further down.
            ValidationView validation = TransactionServiceManager.MyInstance.CloseTransaction(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);

            HelperClass.ShowValidationViewMessage(this, validation);

            // A null validation counts as success; only an explicit false takes the cancel path.
            // There a replacement is created first, so the context always holds a transaction
            // while the old one is cancelled. The old transaction is also removed from the order
            // batch, so no batch invoice covers it.
            if (validation != null && validation.Value == false)
            {
                oldTransaction = _currentContext.Transaction;
                _currentContext.Transaction = TransactionServiceManager.MyInstance.CreateTransaction(_currentContext.Login, _currentContext.Shift);
                if (_currentContext.Transaction == null)
                    _currentContext.Transaction = new TransactionView();
                bool canceled;
                CancelTransactionView(oldTransaction, false, out canceled);
                
                if (_transactionBatch.Contains(oldTransaction))
                    _transactionBatch.Remove(oldTransaction);
            }
            else
            {
                // On success the displayed operations are refreshed from the closed transaction
                // before the context switches to the new one.
                UpdateOperationsToShowWithTransactionData();
                _currentContext.Transaction = TransactionServiceManager.MyInstance.CreateTransaction(_currentContext.Login, _currentContext.Shift);
                if (_currentContext.Transaction == null)
                    _currentContext.Transaction = new TransactionView();
            }

            // Raised after either branch so that bound views pick up the replacement transaction.
            OnPropertyChanged(new PropertyChangedEventArgs("TransactionImage"));

            _haveToEmptyOperationsToShow = true;

            // Each order that finishes production while orders are being closed triggers its own
            // letters. _currentIssuingOrder is then cleared so the same order does not produce
            // them a second time.
            if (_closingOrders && _currentIssuingOrder != null)
            {
                // The production of the last order is finished.
                // The letters are produced.

                CRMApplicationHelper.ProduceLettersAfterEachProducedOrder(
                    this,
                    (Torvozo.Services.LoginView) _currentContext.Login.GetServicesLogin(),
                    _currentIssuingOrder.Id);

                _currentIssuingOrder = null;
            }

            // Closing continues while either list still holds entries; for example, one remaining
            // order payment keeps it true even when _ordersToClose is empty.
            _closingOrders =
                (_ordersToClose != null && _ordersToClose.Count > 0)
                ||
                (_orderPaymentsToClose != null && _orderPaymentsToClose.Count > 0);

            // Reached when no order closing is pending. Counters are reset and end-of-production
            // letters and labels are produced for the collected order ids, passing null when none
            // were collected. Batch invoices, the customer reset and the preferred data refresh
            // follow.
            if (!_closingOrders)
            {
                _ordersIndex = 0;
                _ordersQuantity = 0;

                // The letters and the labels are produced.

                CRMApplicationHelper.ProduceLettersAtOrdersProductionEnd(
                    this,
                    (Torvozo.Services.LoginView) _currentContext.Login.GetServicesLogin(),
                    _closedOrderIdsToProduceLettersAndLabels == null
                    ? null
                    : _closedOrderIdsToProduceLettersAndLabels.ToArray());
                _closedOrderIdsToProduceLettersAndLabels = null;

                // Get invoice reports with periodically productions

                InvoiceReportView[] invoiceReports =
                    TransactionServiceManager.MyInstance.GetInvoiceReportsForTransactionBatch(_currentContext.Login, _currentContext.Shift, _transactionBatch.ToArray());

                // Only reports set to AutomaticAfterTransaction are printed here, each over the
                // whole batch; reports with other production modes are skipped.
                if (invoiceReports != null && invoiceReports.Length > 0)
                {
                    foreach (InvoiceReportView invoiceReport in invoiceReports)
                    {
                        if (invoiceReport != null && invoiceReport.ProductionMode == InvoiceProductionModeEnum.AutomaticAfterTransaction)
                        {
                            ValidationView invoiceValidation = TransactionServiceManager.MyInstance.PrintInvoiceReports(_currentContext.Login, _currentContext.Shift, _transactionBatch.ToArray(), null, invoiceReport);

                            HelperClass.ShowValidationViewMessage(this, invoiceValidation);
                        }
                    }
                }

                // Cleared only after printing, so the batch spans every transaction collected
                // since order closing began.
                _transactionBatch.Clear();

                // The next transaction starts without a B2B or a B2C customer.
                SetCurrent((B2BCustomerView) null, _currentContext, false);
                SetCurrent((B2CCustomerView) null);
                ValidityStartDatePreferenceView validityStartDatePreference =
                    ProductOperationServiceManager.MyInstance.GetValidityStartDatePreference(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                // With the automatic-today preference, the validity start date resets to today
                // unless the date mode is one of the two blocked modes. The time resets to now
                // unless the time mode is blocked. A blocked date also leaves the time untouched.
                if(validityStartDatePreference != null && validityStartDatePreference.AutomaticToday)
                {
                    if(_dateMode != DateMode.SpecificDateAndBlocked && _dateMode != DateMode.TomorrowAndBlocked)
                    {
                        _dateMode = DateMode.Today;
                        _lastSelectedValidityStartDate = DateTime.Today;
                        if(_timeMode != TimeMode.SpecificTimeAndBlocked)
                        {
                            _timeMode = TimeMode.Now;
                            _lastSelectedValidityStartTime = DateTime.Now.TimeOfDay;
                        } // if
                        
                    } // if
                } // if
                // Preferred values are reapplied only for the listed fields, and the current
                // operation and action pad are then rebuilt from them.
                UpdateContextWithPreferredData(
                    PreferredDataEnum.Quantity | 
                    PreferredDataEnum.Date |
                    PreferredDataEnum.B2CCustomer | PreferredDataEnum.B2BCustomer |
                    PreferredDataEnum.PriceCategory | 
                    PreferredDataEnum.Product |
                    PreferredDataEnum.DataCarrierMode |
                    PreferredDataEnum.CurrentActionType);
                UpdateCurrentOperation();
                UpdateActionPad();
            }

            // Not completely issued operations are cancelled if they can be cancelled

            List<ProductOperationView> operationsToCancel = new List<ProductOperationView>();

            // Operations are read from the old transaction, which has already been closed or
            // cancelled above.
            ProductOperationView[] operations =
                TransactionServiceManager.MyInstance.GetProductOperations(_currentContext.Login, _currentContext.Shift, oldTransaction);

            if (operations != null && operations.Length > 0)
            {
                foreach (ProductOperationView operation in operations)
                {
                    if (operation.Type == ProductOperationTypeEnum.Sale)
                    {
                        ProductOperationIssuingStatusView productOperationIssuingStatus =
                            IssuingServiceManager.MyInstance.GetProductOperationIssuingStatus(_currentContext.Login, _currentContext.Shift, oldTransaction, operation);

                        // A sale is a candidate only when its issuing is paused and only part of
                        // it was issued, e.g. quantity 5 with 3 issued; a paused sale with 5 of 5
                        // issued is left alone. Each candidate must also pass the cancel
                        // validation, where null counts as allowed.
                        if (productOperationIssuingStatus != null &&
                            productOperationIssuingStatus.Status == IssuingStatusEnum.Paused &&
                            operation.Quantity != productOperationIssuingStatus.IssuingQuantity)
                        {
                            validation =
                                TransactionServiceManager.MyInstance.ValidateCancelProductOperation(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, operation, ProductCancellationModeEnum.Cancel);

                            if (validation == null || validation.Value)
                                operationsToCancel.Add(operation);
                        }
                    }
                }
            }

            // validate and assign the b2b customer if it is still open

            if (operationsToCancel.Count > 0)
            {
                // Before the sales are cancelled, the old transaction's B2B customer is
                // revalidated and set on the new transaction together with its attributes, each
                // validated before being added. A customer that fails validation is not set, and
                // its attributes are not copied.
                if (!string.IsNullOrEmpty(oldTransaction.B2BCustomerId))
                {
                    B2BCustomerView b2bCustomer = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, oldTransaction.B2BCustomerId);

                    validation = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, b2bCustomer);

                    HelperClass.ShowValidationViewMessage(this, validation);

                    if (validation == null || validation.Value)
                    {
                        SetCurrent(b2bCustomer, _currentContext, true);

                        AttributeView[] attributes =
                            B2BCustomerAdditionalDataServiceManager.MyInstance.GetB2BCustomerAttributes(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _b2bCustomer);

                        if (attributes != null && attributes.Length > 0)
                        {
                            foreach (AttributeView attribute in attributes)
                            {
                                validation = B2BCustomerAdditionalDataServiceManager.MyInstance.ValidateB2BCustomerAttribute(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, b2bCustomer, attribute);

                                HelperClass.ShowValidationViewMessage(this, validation);

                                if (validation == null || validation.Value)
                                {
                                    validation = B2BCustomerAdditionalDataServiceManager.MyInstance.AddB2BCustomerAttribute(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, b2bCustomer, attribute);

                                    HelperClass.ShowValidationViewMessage(this, validation);
                                }
                            }
                        }
                    }
                }
                else
                    SetCurrent((B2BCustomerView) null, _currentContext, true);

                // Transaction attributes of the old transaction are copied to the new one in the
                // same way, whether or not a B2B customer existed. Failed validations are only
                // shown and do not stop the loop.
                AttributeView[] transactionAtributes =
                    TransactionAdditionalDataServiceManager.MyInstance.GetTransactionAttributes(_currentContext.Login, _currentContext.Shift, oldTransaction);

                if (transactionAtributes != null && transactionAtributes.Length > 0)
                {
                    foreach (AttributeView attribute in transactionAtributes)
                    {
                        validation = TransactionAdditionalDataServiceManager.MyInstance.ValidateTransactionAttribute(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, attribute);

                        HelperClass.ShowValidationViewMessage(this, validation);

                        if (validation == null || validation.Value)
                        {
                            validation = TransactionAdditionalDataServiceManager.MyInstance.AddTransactionAttribute(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, attribute);

                            HelperClass.ShowValidationViewMessage(this, validation);
                        }
                    }
                }

                // Raised once after the customer and attributes are settled. The collected sales
                // are then deleted in Cancel mode, passing the new transaction's id.
                OnPropertyChanged(new PropertyChangedEventArgs("B2BCustomerInfo"));

                // Cancel the operations

                foreach (ProductOperationView operation in operationsToCancel)
                DeleteProductOperationView(_currentContext.Transaction.Id, operation, ProductCancellationModeEnum.Cancel);
            }

            // Check unclosed orders

            ProductOperationView[] operationsOfNewTransaction = TransactionServiceManager.MyInstance.GetProductOperations(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);

            // If the new transaction already holds operations, order closing is abandoned and all
            // its state is reset. If the new transaction is empty and orders are still pending,
            // the next order closing is started.
            if (operationsOfNewTransaction != null && operationsOfNewTransaction.Length > 0)
            {
                if (_closingOrders)
                {
                    _ordersIndex = 0;
                    _ordersQuantity = 0;
                    _endOrderTransactionLabel = null;
                    _ordersToClose = null;
                    _orderPaymentsToClose = null;
                    _closingOrders = false;
                    UpdateActionPad();
                } // if
            }
            else if (_closingOrders)
                StartFirstCloseOrder();

            // The shift turnover in the top right is refreshed only when that display is enabled.
            if (_displayShiftTurnover)
                OnPropertyChanged(new PropertyChangedEventArgs("InformationDataTopRight"));

            // Passing false to the check below lets it run up to 20 seconds before the configured
            // interval has fully elapsed.
            OnTransactionWasClosed();

            // CheckServerNotifications

            CheckServerNotifications(false);
        }

        /// <summary>
        /// Starts background loading with the current login, or null when there is no context, and
        /// checks notifications at once; the first check also creates the notification timer.
        /// </summary>
        public override void OnShown()
        {
            _workerLoadApplicationAfterCashDeskOnShown.RunWorkerAsync(_currentContext != null ? _currentContext.Login : null);

            // CheckServerNotifications

            CheckServerNotifications(false);
        }

        /// <summary>
        /// Runs on the worker thread. The argument is cast with as, so anything that is not a
        /// LoginView reaches the service as null.
        /// </summary>
        private void _workerLoadApplicationAfterCashDeskOnShown_DoWork(object sender, DoWorkEventArgs e)
        {
            LoginServiceManager.MyInstance.LoadCashDeskAfterOnShown(e.Argument as LoginView);
        }

        /// <summary>
        /// Polls the server for notifications newer than the previous check and routes them by
        /// severity. The first call creates a 10 second timer; later calls are throttled against
        /// the preference interval, which is given in minutes.
        /// </summary>
        private void CheckServerNotifications(bool fromTimer)
        {
            // Only cashier and supervisor sessions poll; other login modes and a missing context
            // return without creating the timer.
            if (_currentContext == null || (_currentContext.Login.LoginMode != LoginModeEnum.Cashier && _currentContext.Login.LoginMode != LoginModeEnum.Supervisor))
                return;

            bool firstTime = _tmrNotifications == null;

            if (firstTime)
            {
                PreferencesView preferences = PreferencesServiceManager.MyInstance.GetPreferences();
                // Without preferences the timer is not created, so the next call is treated as a
                // first call again.
                if (preferences == null)
                    return;
                _checkNotificationsInterval = preferences.CheckOnLineStatusInMinutes;
                _tmrNotifications = new Timer();
                // The timer ticks every 10 seconds, but each tick still has to pass the
                // elapsed-time gate below.
                _tmrNotifications.Interval = 10000;
                _tmrNotifications.Tick += new EventHandler(tmrNotifications_Tick);
                _tmrNotifications.Enabled = true;
            }
            else
            {
                // Example: an interval of 5 minutes gives 300 seconds, so a timer call needs at
                // least 320 seconds since the last check and a direct call 280. With an interval
                // of 0, a direct call needs -20 seconds and therefore always passes, while a timer
                // call needs 20.
                int intervalInSeconds = _checkNotificationsInterval * 60;
                if (fromTimer)
                    intervalInSeconds += 20;
                else
                    intervalInSeconds -= 20;
                DateTime now = DateTime.Now;
                if (now.Subtract(_lastTimestampGetServerNotifications).TotalSeconds < intervalInSeconds)
                    return;
            }

            // Timer-driven checks after the first are postponed while CanExitApplicationNow
            // returns false. The timestamp is not advanced, so the next tick retries.
            if (!firstTime && fromTimer && !CanExitApplicationNow())
                return;

            // The previous timestamp is captured and the field advanced before the server call, so
            // the query covers the time since the last check.
            DateTime lastTimestampToExecute = _lastTimestampGetServerNotifications;
            _lastTimestampGetServerNotifications = DateTime.Now;
            ServerNotificationView[] notifications =
                OnLineServiceManager.MyInstance.GetServerNotifications(lastTimestampToExecute);

            // A null result still refreshes the area, which also drops expired information
            // notifications.
            if (notifications == null)
            {
                UpdateNotificationsArea();
                return;
            }

            foreach (ServerNotificationView notification in notifications)
            {
                // Error and fatal notifications interrupt the user with a message box: fatal ones
                // get the Stop icon and the error header, errors get Exclamation and the warning
                // header.
                if (notification.Severity == SeverityTypeEnum.Error || notification.Severity == SeverityTypeEnum.Fatal)
                {

                    StandardMessageBoxParameter standardMessageBoxParameter = new StandardMessageBoxParameter();

                    standardMessageBoxParameter.Caption = ApplicationServiceManager.MyInstance.GetApplicationTitle();
                    if (standardMessageBoxParameter.Caption == null)
                        standardMessageBoxParameter.Caption = string.Empty;
                    if (notification.Severity == SeverityTypeEnum.Fatal)
                    {
                        standardMessageBoxParameter.StandardMessageBoxIcon = StandardMessageBoxIcon.Stop;
                        standardMessageBoxParameter.HeaderMessage = FindMessage(LocalizationEnum.NotificationError);
                    }
                    else
                    {
                        standardMessageBoxParameter.StandardMessageBoxIcon = StandardMessageBoxIcon.Exclamation;
                        standardMessageBoxParameter.HeaderMessage = FindMessage(LocalizationEnum.NotificationWarning);
                    }

                    standardMessageBoxParameter.Text = notification.Description;
                    // The validity period is appended on a new line only when both timestamps are
                    // set, DateTime.MinValue meaning unset.
                    if (notification.FromTimestamp != DateTime.MinValue && notification.ToTimestamp != DateTime.MinValue)
                    {
                        string validity =
                            string.Format(LocalizedText.StringConcatenationArrow,
                            notification.FromTimestamp.ToString(), notification.ToTimestamp.ToString());

                        standardMessageBoxParameter.Text =
                            standardMessageBoxParameter.Text + "\r\n" +
                            string.Format(LocalizedText.StringConcatenationColon,
                            FindMessage(LocalizationEnum.NotificationValidity), validity);
                    }

                    standardMessageBoxParameter.StandardMessageBoxButtons = StandardMessageBoxButtons.Ok;

                    OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(standardMessageBoxParameter));

                    // A fatal notification flags the application for restart, requests the window
                    // to close and returns at once. Later notifications in the array are then not
                    // processed, and the area is not updated.
                    if (notification.Severity == SeverityTypeEnum.Fatal)
                    {
                        ApplicationMustRestart = true;
                        OnCloseWindowRequired(new EventArgs());
                        return;
                    } // if
                }
                else
                    _informationNotifications.Add(notification);
            } // foreach

            UpdateNotificationsArea();
        }

        private void tmrNotifications_Tick(object sender, EventArgs e)
        {
            // Timer path: true widens the throttle window by 20 seconds and enables the
            // CanExitApplicationNow check.
            CheckServerNotifications(true);
        }

        /// <summary>
        /// Rebuilds the middle-right information text from the kept information notifications.
        /// Expired entries are removed, the rest are sorted and joined into the full text, and the
        /// first one's description becomes the short text.
        /// </summary>
        private void UpdateNotificationsArea()
        {
            // An empty list clears both texts and still raises the change.
            if (_informationNotifications.Count == 0)
            {
                _informationDataMiddleRightWhole = string.Empty;
                _informationDataMiddleRight = string.Empty;
                OnPropertyChanged(new PropertyChangedEventArgs("InformationDataMiddleRight"));
                return;
            }
            // Iterating over a copy allows removal from the list inside the loop, which a List<T>
            // enumerator would reject. A notification expires once its end timestamp is set and in
            // the past.
            foreach (ServerNotificationView informationNotification in _informationNotifications.ToArray())
            {
                if (informationNotification.ToTimestamp != DateTime.MinValue && informationNotification.ToTimestamp < DateTime.Now)
                    _informationNotifications.Remove(informationNotification);
            } // foreach
            _informationNotifications.TrimExcess();

            // Sort order: newest start first, then earliest end, then name, and finally
            // description. Name and description only decide the order when both entries have them.
            _informationNotifications.Sort(
                delegate(ServerNotificationView snv1, ServerNotificationView snv2)
                {
                    if (snv1.FromTimestamp != snv2.FromTimestamp)
                        return -1 * snv1.FromTimestamp.CompareTo(snv2.FromTimestamp); // Descending sort
                    if (snv1.ToTimestamp != snv2.ToTimestamp)
                        return snv1.ToTimestamp.CompareTo(snv2.ToTimestamp); // Ascending sort
                    if (!string.IsNullOrEmpty(snv1.Name) && !string.IsNullOrEmpty(snv2.Name) && snv1.Name != snv2.Name)
                        return snv1.Name.CompareTo(snv2.Name); // Ascending sort
                    if (!string.IsNullOrEmpty(snv1.Description) && !string.IsNullOrEmpty(snv2.Description))
                        return snv1.Description.CompareTo(snv2.Description); // Ascending sort
                    return 0;
                }
            );

            _informationDataMiddleRightWhole = string.Empty;
            StringBuilder notificationsStringBuilder = new StringBuilder();
            foreach (ServerNotificationView informationNotification in _informationNotifications)
            {
                // Entries are separated by a blank line, with none before the first.
                if (notificationsStringBuilder.Length != 0)
                {
                    notificationsStringBuilder.AppendLine();
                    notificationsStringBuilder.AppendLine();
                } // if

                // Append timestamps

                if (informationNotification.FromTimestamp != DateTime.MinValue && informationNotification.ToTimestamp != DateTime.MinValue)
                {
                    // With both timestamps, the range is joined by the arrow format and the hyphen
                    // format with empty arguments then appends its separator. With only a start,
                    // that start alone precedes the separator.
                    notificationsStringBuilder.Append(
                        string.Format(LocalizedText.StringConcatenationArrow,
                        informationNotification.FromTimestamp.ToString(), informationNotification.ToTimestamp.ToString()));
                    notificationsStringBuilder.Append(
                        string.Format(LocalizedText.StringConcatenationHyphen,
                        string.Empty, string.Empty));
                } // if
                else if (informationNotification.FromTimestamp != DateTime.MinValue)
                {
                    notificationsStringBuilder.Append(informationNotification.FromTimestamp.ToString());
                    notificationsStringBuilder.Append(
                        string.Format(LocalizedText.StringConcatenationHyphen,
                        string.Empty, string.Empty));
                } // if

                // Name and description are joined with the colon format when both exist; otherwise
                // whichever one is present is used alone.
                if (!string.IsNullOrEmpty(informationNotification.Name) && !string.IsNullOrEmpty(informationNotification.Description))
                {
                    notificationsStringBuilder.Append(
                        string.Format(LocalizedText.StringConcatenationColon,
                        informationNotification.Name, informationNotification.Description));
                }
                else if (!string.IsNullOrEmpty(informationNotification.Name))
                    notificationsStringBuilder.Append(informationNotification.Name);
                else if (!string.IsNullOrEmpty(informationNotification.Description))
                    notificationsStringBuilder.Append(informationNotification.Description);
            } // foreach
            _informationDataMiddleRightWhole = notificationsStringBuilder.ToString();
            // The short text is the description of the first entry after sorting, i.e. the
            // notification with the latest start.
            _informationDataMiddleRight = _informationNotifications.Count > 0 ? _informationNotifications[0].Description : string.Empty;
            OnPropertyChanged(new PropertyChangedEventArgs("InformationDataMiddleRight"));
        }

        /// <summary>
        /// Called by the timer to follow up the issuing.
        /// </summary>
        private void tmrFollowUp_Tick(object sender, EventArgs e)
        {
            // Nothing is done while issuing is disabled, so pending stop or new-transaction flags
            // stay set until issuing is enabled again.
            if (!IssuingManager.IsIssuingEnabled)
                return;

            bool somethingChanged = false;

            // Update the operations if the issuing has changed

            if(IssuingManager.DoFollowUp(_currentContext))
            {
                UpdateOperationsToShowWithTransactionData();
                somethingChanged = true;
            }

            // Finish button hit, wait until all tickets IsIssuingPaused or IsIssuingDone

            if (_waitClearIssuingDone && (IssuingManager.IsIssuingPaused() || IssuingManager.IsIssuingDone()))
            {
                // A stop completes when issuing is either paused or done. While orders are being
                // closed, the remaining orders and payments are discarded, but _closingOrders
                // itself is not reset here.
                if (_closingOrders)
                {
                    _ordersIndex = 0;
                    _ordersQuantity = 0;

                    // Forget the orders still to be closed.

                    _ordersToClose = null;
                    _orderPaymentsToClose = null;
                }

                _waitClearIssuingDone = false;
                somethingChanged = true;

                IssuingManager.FinishStopIssuing(_currentContext);
            }

            // NEW TRANSACTION button hit, wait until all tickets IsIssuingDone

            else if (_waitIssuingDoneNewTransaction && IssuingManager.IsIssuingDone())
            {
                // A new-transaction request waits only for done, not paused. Because of the else,
                // one tick handles at most one of the two requests. Interaction is blocked under a
                // fresh id for the whole switch and released with the same id.
                Guid blockId = Guid.NewGuid();
                BlockUserInteraction(blockId);

                _waitIssuingDoneNewTransaction = false;

                somethingChanged = true;

                IssuingManager.BeforeNewTransaction();

                // Save the transaction view before to continue the process in case it is necessary to make the invoice

                TransactionView pendingInvoiceReportTransaction = _currentContext.Transaction;

                // MakeNewTransaction replaces _currentContext.Transaction, so the invoice, if due,
                // is produced for the old transaction kept in the local above.
                MakeNewTransaction();

                // if the option of automatic invoice is selected, make the invoice

                if (CheckAutomaticInvoice(true))
                    DoInvoiceOfTransaction(pendingInvoiceReportTransaction);

                RestoreUserInteraction(blockId);
            }

            // Something has changed, actualize the action pad

            if (somethingChanged)
            {
                // The action pad, the order voucher display and the enabled actions are refreshed
                // at most once per tick, and only when a branch above changed state.
                UpdateActionPad();
                UpdateCurrentOperationOrderVoucher();
                UpdateEnabledActions(false);
            }
        }

        /// <summary>
        /// Decides whether an automatic invoice is due at the given moment. It returns false when
        /// there are no reports, when on-demand invoicing is on, or when no report uses an
        /// automatic mode. Otherwise, with issuingDone true it returns true only if some automatic
        /// report displays the keycard serial number; with false, only if none does. Example: one
        /// AutomaticAfterIssuing report with KeycardSerialNumberDisplay set gives true after
        /// issuing and false before it.
        /// </summary>
        private bool CheckAutomaticInvoice(bool issuingDone)
        {
            if (_invoiceReports == null || _invoiceReports.Length == 0 || _invoiceOnDemand)
                return false;

            bool automaticProductionMode = false;
            bool hasKeycard = true;

            foreach (InvoiceReportView report in _invoiceReports)
            {
                if (report != null)
                {
                    if (report.ProductionMode == InvoiceProductionModeEnum.AutomaticAfterTransaction || report.ProductionMode == InvoiceProductionModeEnum.AutomaticAfterIssuing)
                    {
                        automaticProductionMode = true;
                        if (report.KeycardSerialNumberDisplay)
                            hasKeycard = false;
                    }
                }
            }

            if (!automaticProductionMode)
                return false;
            else
            {
                if (issuingDone)
                    return !hasKeycard;
                else
                    return hasKeycard;
            }
        }

        #region IssuingManagerMethods

        /// <summary>
        /// Sets up issuing for the current transaction. It initializes IssuingManager, starts the
        /// follow-up timer and starts ticket issuing for each product operation that needs it.
        /// </summary>
        private void InitIssuing()
        {
            // In keycard collection mode, issuing is set up only when the transaction belongs to
            // an order.
            if (_currentContext.Login.LoginMode == LoginModeEnum.CollectKeycards && String.IsNullOrEmpty(_currentContext.Transaction.OrderId))
                return;

            IssuingManager.Init(this);

            // A new follow-up timer is created on each call; it fires every 500 ms and drives
            // tmrFollowUp_Tick.
            tmrFollowUp = new Timer();
            tmrFollowUp.Interval = 500;
            tmrFollowUp.Start();

            IssuingManager.EnableIssuingFollowUp(true, this);

            tmrFollowUp.Tick += tmrFollowUp_Tick;

            foreach (Operation operation in _operationsToDisplay)
            {
                // Cash currency rows are skipped. For the other rows, Tag is cast to
                // ProductOperationView and null tags are skipped.
                if (operation.Type != OperationTypeEnum.CashCurrency)
                {
                    ProductOperationView productOperation = (ProductOperationView) operation.Tag;
                    if (productOperation != null)
                    {
                        bool startTicketsIssuing = false;
                        // With automatic end of operation, every product operation is started.
                        // Otherwise only those whose status is NotIssued or Pending are started;
                        // any other status, such as Paused, is not restarted, and a null status is
                        // skipped.
                        if (IssuingManager.IsAutomaticEndOfOperation(_currentContext))
                            startTicketsIssuing = true;
                        else
                        {
                            ProductOperationIssuingStatusView issuingStatus =
                                IssuingServiceManager.MyInstance.GetProductOperationIssuingStatus(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, productOperation);
                            if (issuingStatus != null)
                            {
                                if (issuingStatus.Status == IssuingStatusEnum.NotIssued || issuingStatus.Status == IssuingStatusEnum.Pending)
                                    startTicketsIssuing = true;
                            }
                        }
                        if (startTicketsIssuing)
                            IssuingManager.StartTicketsIssuing(_currentContext, productOperation);
                    }
                }
            }
        }

        /// <summary>
        /// Asks IssuingManager to begin stopping. The wait flag is set only when it accepts, and
        /// the follow-up tick clears the flag once issuing is paused or done.
        /// </summary>
        private void BeginStopIssuing()
        {
            if (!IssuingManager.BeginStopIssuing(_currentContext))
                return;

            _waitClearIssuingDone = true;
        }

        /// <summary>
        /// Asks the user for one string through the additional-data window, using a single
        /// unrestricted string attribute with the given length bounds. Returns null on cancel or
        /// when the window yields anything other than exactly one attribute, an empty string when
        /// that attribute is null, and otherwise its value cast to string.
        /// </summary>
        internal string InputStringMessage(string caption, string header, System.Drawing.Icon icon, string definition, string prompt, int minLength, int maxLength)
        {
            StringAttributeTypeView attributeType = new StringAttributeTypeView("InputString", prompt, null, AttributeValueRestrictionsEnum.NoRestrictions, minLength, maxLength, CharacterCasingEnum.Undefined);

            AttributeView attribute = null;

            using (AdditionalDataWindowManager windowManager = new AdditionalDataWindowManager(_currentContext, new AttributeTypeView[] { attributeType }, caption, header, icon, definition, false))
            {
                // When ShowTheWindow is false, the window is not displayed and FinishProcess runs
                // directly; its message box requests are forwarded only for the duration of that
                // call.
                if (windowManager.ShowTheWindow())
                    this.ShowAdditionalDataWindowManager(windowManager, false);
                else
                {
                    windowManager.StandardMessageBoxRequired += new StandardMessageBoxEventHandler(AdditionalDataWindowManager_StandardMessageBoxRequired);
                    if (windowManager.FinishProcess(false))
                        windowManager.DialogResult = DialogResult.OK;
                    else
                        windowManager.DialogResult = DialogResult.Cancel;
                    windowManager.StandardMessageBoxRequired -= new StandardMessageBoxEventHandler(AdditionalDataWindowManager_StandardMessageBoxRequired);
                }

                if (windowManager.DialogResult != DialogResult.OK)
                    return null;
                if (windowManager.AttributeViewResult == null || windowManager.AttributeViewResult.Length != 1)
                    return null;

                attribute = windowManager.AttributeViewResult[0];
            }
            // After the using block disposes the window manager, a full collection runs, pending
            // finalizers are awaited, and a second collection picks up the objects they released.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();

            if (attribute == null)
                return string.Empty;
            else
                return (string) attribute.Value;
        }

        #endregion // IssuingManagerMethods

        #region Privileged mode

        /// <summary>
        /// Shows the login window in supervisor usage with a login prefilled from the current one:
        /// company, culture, and the sale profile with its password, in Supervisor mode. Returns
        /// the validated login only when the dialog ended with OK, otherwise null.
        /// </summary>
        internal LoginView GetSupervisorLogin()
        {
            Cursor oldCursor = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            LoginView newLogin = new LoginView();

            newLogin.CompanyId = _currentContext.Login.CompanyId;
            newLogin.CultureId = _currentContext.Login.CultureId;
            newLogin.LoginMode = LoginModeEnum.Supervisor;
            newLogin.SaleProfileId = _currentContext.Login.SaleProfileId;
            newLogin.SaleProfilePassword = _currentContext.Login.SaleProfilePassword;

            LoginView currentSupervisorLogin = null;

            using (LoginWindowManager windowManager = new LoginWindowManager(_currentContext.Login, newLogin, LoginWindowManager.LoginWindowManagerUsageEnum.SupervisorLogin))
            {
                // The default cursor is shown while the dialog is open and the wait cursor again
                // afterwards; the caller's cursor is restored at the end.
                this.Cursor = Cursors.Default;

                this.OnSecondaryWindowRequired(
                    new SecondaryWindowEventArgs(windowManager, null));

                this.Cursor = Cursors.WaitCursor;

                if (windowManager.DialogResult == DialogResult.OK && windowManager.ValidatedLogin != null)
                    currentSupervisorLogin = windowManager.ValidatedLogin;
            } // using
            this.Cursor = oldCursor;

            return currentSupervisorLogin;
        }
        
        /// <summary>
        /// Switches the context to a supervisor login after reopening the shift with it, and keeps
        /// the cashier login in _cashierLogin for DisconnectSupervisor.
        /// </summary>
        private void ConnectAsSupervisor()
        {
            Cursor oldCursor = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            LoginView currentSupervisorLogin = GetSupervisorLogin();

            if (currentSupervisorLogin != null)
            {
                // The supervisor must be a different user from the one logged in; the same user
                // only gets a message and nothing changes.
                if (currentSupervisorLogin.UserId == _currentContext.Login.UserId)
                {
                    OnStandardMessageBoxRequired(
                        new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.InvalidSupervisor), ApplicationServiceManager.MyInstance.GetApplicationTitle(), StandardMessageBoxButtons.Ok, StandardMessageBoxIcon.Exclamation
                        ));
                }
                else
                {
                    this.Cursor = Cursors.WaitCursor;

                    ValidationView validation =
                        ShiftServiceManager.MyInstance.OpenShift(currentSupervisorLogin, _currentContext.Shift);

                    // If the shift cannot be opened for the supervisor, the message is shown and
                    // DisconnectSupervisor reopens the shift for the cashier. _cashierLogin is
                    // filled from the current login only when it is not already set, so an earlier
                    // cashier login is not overwritten.
                    if (validation != null && !validation.Value)
                    {
                        this.Cursor = Cursors.Default;

                        OnStandardMessageBoxRequired(
                            new StandardMessageBoxEventArgs(validation.Message, ApplicationServiceManager.MyInstance.GetApplicationTitle(), StandardMessageBoxButtons.Ok, StandardMessageBoxIcon.Exclamation
                            ));

                        this.Cursor = Cursors.WaitCursor;
                        if (_cashierLogin == null)
                            _cashierLogin = _currentContext.Login;
                        DisconnectSupervisor();
                    }
                    else
                    {
                        // keep the information that the connected user is the supervisor
                        _cashierLogin = _currentContext.Login;
                        // Preferred data, the current operation and the header are rebuilt for the
                        // supervisor. The header detail is the user's string form or, when no user
                        // is found, the login id.
                        _currentContext.Login = currentSupervisorLogin;
                        UpdateContextWithPreferredData(PreferredDataEnum.All);
                        UpdateCurrentOperation();
                        UserView user =
                            LoginServiceManager.MyInstance.GetUser(_currentContext.Login, _currentContext.Login.UserId);
                        string header = FindMessage(LocalizationEnum.Supervisor);
                        string detail =
                            user != null ? user.StringRepresentation : _currentContext.Login.Id;
                        UpdateInformationData(false, header, detail);
                        OnPropertyChanged(new PropertyChangedEventArgs("LightsMode"));
                        UpdateActionPad();
                    }
                }
            }
            this.Cursor = oldCursor;
        }

        /// <summary>
        /// Returns to the cashier login by reopening the shift with _cashierLogin. If the service
        /// rejects this, the message is shown, the supervisor login stays in the context and
        /// _cashierLogin is left unchanged.
        /// </summary>
        private void DisconnectSupervisor()
        {
            Cursor oldCursor = this.Cursor;
            this.Cursor = Cursors.WaitCursor;
            
            ValidationView validation =
                ShiftServiceManager.MyInstance.OpenShift(_cashierLogin, _currentContext.Shift);

            if (validation != null && !validation.Value)
            {
                this.Cursor = Cursors.Default;

                OnStandardMessageBoxRequired(
                    new StandardMessageBoxEventArgs(
                    validation.Message,
                    ApplicationServiceManager.MyInstance.GetApplicationTitle(),
                    StandardMessageBoxButtons.Ok,
                    StandardMessageBoxIcon.Exclamation));

                return;
            }

            // On success the cashier login is restored, _cashierLogin is cleared, and the display
            // data is rebuilt for the cashier.
            _currentContext.Login = _cashierLogin;
            _cashierLogin = null;
            UpdateContextWithPreferredData(PreferredDataEnum.All);
            UpdateCurrentOperation();
            UpdateInformationData(true, null, null);
            OnPropertyChanged(new PropertyChangedEventArgs("LightsMode"));
            UpdateActionPad();
            this.Cursor = oldCursor;
        }

        #endregion // Privileged mode
    }
}
