/*
 * Covers part of the cash desk window: locking the application until someone logs in again,
 * producing invoices when a transaction ends, closing queued orders and order payments, refreshing
 * preferences and information labels, and running the payment dialog. The close-order work shares
 * state across calls. LoadCloseOrders fills _ordersToClose, _orderPaymentsToClose and the
 * _ordersIndex/_ordersQuantity counters. ValidateCloseOrders asks the operator to confirm and may
 * drop a queue. StartFirstCloseOrder takes the head of a queue, and calls itself again to skip any
 * item that could not be made current. StartPaymentProcess may add a discount operation before
 * PaymentProcess and removes it again if the payment does not complete. UpdateActionPad only
 * postpones the pad refresh while the window is busy.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.Threading;
using System.Windows.Forms;
using Torvozo.Application;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.Helpers;
using Torvozo.Internationalization;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using LoginView = Torvozo.CashDeskServices.LoginView;
using TorvoZo.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

namespace Torvozo.CashDeskApplication
{
	#region CashDeskWindowManager

	internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
	{

		#region Methods

		#region Common Methods

		#region RunLockApplication
		/// <summary>
		/// Sets the Lock login right, then loops until a valid re-login. Each outer pass shows the
		/// locked message. The inner loop repeats the login dialog after each failed attempt, and a
		/// canceled dialog goes back to the locked message. The Lock right is cleared afterwards,
		/// and the cursor saved on entry is always restored.
		/// </summary>
		private void RunLockApplication()
		{
			// Saved so the caller's cursor comes back at the end, whether or not the lock was
			// granted.
			Cursor currentCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			// Field-by-field copy of the current login, passed to the login window together with
			// the current login itself.
			LoginView loginView = new LoginView();
			loginView.CompanyId = _currentContext.Login.CompanyId;
			loginView.CultureId = _currentContext.Login.CultureId;
			loginView.Id = _currentContext.Login.Id;
			loginView.Image = _currentContext.Login.Image;
			loginView.ImagePlacement = _currentContext.Login.ImagePlacement;
			loginView.LoginMode = _currentContext.Login.LoginMode;
			loginView.SaleProfileId = _currentContext.Login.SaleProfileId;
			loginView.SaleProfilePassword = _currentContext.Login.SaleProfilePassword;
			loginView.StringRepresentation = _currentContext.Login.StringRepresentation;
			loginView.UserId = _currentContext.Login.UserId;

            // A null result counts as success in the check below. A false Value skips the whole
            // lock loop.
            ValidationView result = LoginServiceManager.MyInstance.SetLoginRight(_currentContext.Login, LoginFunctionEnum.Lock,
				true);
			HelperClass.ShowValidationViewMessage(this, result);

			if (result == null || result.Value)
			{
				// The application is set as locked
				IsLocked = true;

				#region Loop Until the User could be logged or Close The Cash Desk

				// The only way out of this loop is a login that the service reports as Valid.
				// Canceling the login dialog never ends it.
				bool cashDeskClose = false;
				while (!cashDeskClose)
				{
					// The unlock button is both the only button and the default one of the locked
					// message.
					OneToOneRelationStruct cmdUnlockAction = new OneToOneRelationStruct("cmdUnlock", FindMessage(LocalizationEnum.UnlockApplicationButtonLabel));
                    HelperClass.ShowInformationMessageBox(this, FindMessage(LocalizationEnum.LockedApplicationMessage), string.Empty, new List<OneToOneRelationStruct> { cmdUnlockAction }, cmdUnlockAction);

					bool unlockCanceled = false;

					// Runs again after a rejected login, so the operator can retry without seeing
					// the locked message again.
					while (!unlockCanceled && !cashDeskClose)
					{
						using (LoginWindowManager loginWindowManager =
                            new LoginWindowManager(_currentContext.Login, loginView, LoginWindowManager.LoginWindowManagerUsageEnum.UnlockApplicationLogin))
						{
							// Default cursor while the login window is displayed; the wait cursor
							// returns as soon as it is done.
							this.Cursor = Cursors.Default;
							this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(loginWindowManager, null));
							this.Cursor = Cursors.WaitCursor;

							unlockCanceled = false;
							// Only OK together with a non-null validated login counts as an
							// attempt. Any other outcome sets unlockCanceled and goes back to the
							// outer loop.
							if (loginWindowManager.DialogResult == DialogResult.OK && loginWindowManager.ValidatedLogin != null)
							{
                                CashDeskLoadingValidationView loginRealised = LoginServiceManager.MyInstance.SetLogin(loginWindowManager.ValidatedLogin);
                                // A null result from SetLogin shows no warning and leaves
                                // unlockCanceled false, so the login dialog simply opens again.
                                if (loginRealised != null && loginRealised.LoginValidation == LoginValidationValueEnum.Valid)
								{
									cashDeskClose = true;
								}
                                else if (loginRealised != null)
								{
                                    HelperClass.ShowWarningMessageBox(this, loginRealised.Message, string.Empty);
								}
							}
							else
							{
								unlockCanceled = true;
							}
						}
					}
				}
				#endregion


				// The application is no more set as locked
				IsLocked = false;

				// Clears the Lock right once unlocked, and its result is reported the same way as
				// when the right was set.
				result = LoginServiceManager.MyInstance.SetLoginRight(_currentContext.Login, LoginFunctionEnum.Lock, false);
				HelperClass.ShowValidationViewMessage(this, result);
			}

			this.Cursor = currentCursor;
		}
		#endregion

		#region DoInvoiceOfTransaction
        /// <summary>
        /// Runs once for each invoice report configured for the transaction end. It first works out
        /// the addressee attributes, then validates them and may let the operator correct them, and
        /// finally prints or displays the report. attributes, b2bCustomerId and isInvoiceCanceled
        /// are declared outside the loop, so values chosen for one report carry over to the next.
        /// After a cancel, the remaining reports are neither validated nor printed, because the
        /// flag is never reset.
        /// </summary>
        private void DoInvoiceOfTransaction(TransactionView transaction)
		{
			this.Cursor = Cursors.WaitCursor;

			// Select the list of Attribute to send to the invoice service.
			AttributeView[] attributes = null;
			string b2bCustomerId = string.Empty;

			bool isInvoiceCanceled = false;
			// With no reports configured, nothing happens apart from setting and resetting the
			// wait cursor.
			if (_invoiceReports != null && _invoiceReports.Length > 0)
			{
				foreach (InvoiceReportView reportView in _invoiceReports)
				{
					// Check if the Transaction B2B Customer is missing
					if (reportView.AddresseeCapture && string.IsNullOrEmpty(transaction.B2BCustomerId))
					{
						// Retrive the B2BCustomers of the current Transaction
						ListAttributeTypeView listAttributeTypeView = B2CCustomerServiceManager.MyInstance.GetTransactionB2CCustomers(_currentContext.Login, _currentContext.Shift, transaction);
						// A null or empty candidate list leaves attributes and b2bCustomerId as
						// they were.
						if (listAttributeTypeView != null && listAttributeTypeView.List != null && listAttributeTypeView.List.Length > 0)
						{
							if (listAttributeTypeView.List.Length == 1)
							{
								// There are one B2CCustomer and this is the current attribute!
								attributes = new AttributeView[] { 
                                        new AttributeView(string.Empty, string.Empty, 
                                        listAttributeTypeView.List[0].Id,
                                        listAttributeTypeView.List[0],0) };

								b2bCustomerId = listAttributeTypeView.List[0].Id;
							}
							else if (string.IsNullOrEmpty(transaction.OrderId))
							{
								// We have to display all the Transaction's B2CCustomer and let the operator chose one

								// Get a control to display the List!
								using (IListDataControlManager listDataControlManager =
									HelperClass.GetListAttributeTypeViewControlManager(listAttributeTypeView))
								{
									using (ControlListData controlListData = new ControlListData(listDataControlManager))
									{
										// The last argument is false here, while the correction
										// window further down passes true with the chosen customer
										// id.
										InvoiceAddresseeWindowManager windowManager = new InvoiceAddresseeWindowManager(
												_currentContext.Login, _currentContext.Shift, transaction, reportView, string.Empty, false);

										windowManager.ControlHeader = FindMessage(LocalizationEnum.HeaderSelection) + LocalizedText.Colon;
										windowManager.Size = PresentationLayerHelper.cSecondaryWindowBigSize;

										this.Cursor = Cursors.Default;
										this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, controlListData));
										this.Cursor = Cursors.WaitCursor;

										if (windowManager.DialogResult == DialogResult.OK)
										{
											// The selection is read back from the list control
											// after OK. A null selection gives an attribute with a
											// null item and sets b2bCustomerId to null rather than
											// empty. Here the attribute's third argument is the
											// list's own Id, not the item's.
											ListItem operatorSelection = (ListItem)((IDataControlManager)listDataControlManager).Value;
											ListItemView derivedListItem = null;
											if (operatorSelection != null)
											{
												derivedListItem = new Torvozo.Services.ListItemView(operatorSelection.Id, operatorSelection.Name);
											}
											attributes = new Torvozo.Services.AttributeView[] { 
												    new AttributeView(string.Empty, string.Empty, listAttributeTypeView.Id,
                                                    derivedListItem, 0) };
											b2bCustomerId = derivedListItem != null ? derivedListItem.Id : null;
										}
										else
										{
											// Once canceled, this and every later report skip
											// validation and printing.
											isInvoiceCanceled = true;
										}
									}
								}
							}
							else
							{
								// This is an Order transaction and we have to get the B2BCustomer from the Order!
								OrderView order = OrderServiceManager.MyInstance.GetOrder(_currentContext.Login, transaction.OrderId);
								// If the order, or its customer id, is missing, attributes and
								// b2bCustomerId are left unchanged.
								if (order != null && !string.IsNullOrEmpty(order.B2CCustomerId))
								{
									B2CCustomerView b2bCustomerView = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, order.B2CCustomerId);
									if (b2bCustomerView != null)
									{
										attributes = new AttributeView[] { 
										    new AttributeView(string.Empty, string.Empty, 
											b2bCustomerView.Id,
											b2bCustomerView,0) };

										b2bCustomerId = b2bCustomerView.Id;
									}
								}
							}
						}
					}

					// Validation runs only for reports that capture an addressee. A null result
					// counts as acceptable and opens no window.
					if (!isInvoiceCanceled && reportView.AddresseeCapture)
					{
						ValidationView validationResult = TransactionServiceManager.MyInstance.ValidateInvoiceAttribute(_currentContext.Login, _currentContext.Shift,
								transaction, b2bCustomerId, reportView);

                        if (validationResult != null && !validationResult.Value)
						{
							// Opens the addressee window with the current customer id and the true
							// flag. OK replaces attributes with the ones the window collected.
							InvoiceAddresseeWindowManager windowManager = new InvoiceAddresseeWindowManager(_currentContext.Login, _currentContext.Shift,
								transaction, reportView, b2bCustomerId, true);

							this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(windowManager, null));

							if (windowManager.DialogResult == DialogResult.OK)
							{
								attributes = windowManager.Attributes;
							}
							else
							{
								isInvoiceCanceled = true;
							}
						}
					}

					if (!isInvoiceCanceled)
					{
						// Check the printer presence
						if (PrinterSettings.InstalledPrinters.Count == 0)
						{
                            StandardMessageBoxEventArgs messageBoxEventArgs =
                                    new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.ErrorPrinter),
                                    ApplicationServiceManager.MyInstance.GetApplicationTitle(), StandardMessageBoxButtons.OK,
                                    StandardMessageBoxIcon.Error, string.Empty);
                            PresentationLayerHelper.ShowStandardMessageBox(this, messageBoxEventArgs);
						}
						else
						{
							// Server and Local modes print through the service. Any other mode
							// builds a report document here and shows it in the invoice window.
							if (reportView != null && (reportView.ProductionMode == InvoiceProductionModeEnum.Server
                                || reportView.ProductionMode == InvoiceProductionModeEnum.Local))
							{
								// Validate the attribute and print the report!
								ValidationView publicitedTitlesResult = TransactionServiceManager.MyInstance.PrintInvoiceReport(
									this._currentContext.Login, this._currentContext.Shift, transaction, attributes, reportView);
								HelperClass.ShowValidationViewMessage(this, publicitedTitlesResult);
							}
							else
							{
								// Create an invoice report to print
								ReportDocument reportDocument =  TransactionServiceManager.MyInstance.GetInvoiceReport(
										this._currentContext.Login, this._currentContext.Shift, transaction, attributes, reportView);
								if (reportDocument != null)
								{
									// Default cursor while the invoice window is shown; the method
									// sets it again at the end in every case.
									this.Cursor = Cursors.Default;
									HelperClass.ShowInvoiceWindow(this, reportDocument, reportView.CopiesQuantity);
									// After the window returns, the data source is detached and
									// the document closed. A null document skips all of this.
									reportDocument.SetDataSource(null);
									reportDocument.Close();
								}
							}
						}
					}
				}
			}
			this.Cursor = Cursors.Default;
		}
		#endregion

		#region LoadCloseOrders
		/// <summary>
		/// Rebuilds the close queues from the action's reference ids. Each id other than "$NONE$"
		/// is tried first as an order, then as an order payment, and ids that load as neither are
		/// dropped. Example: ids {"A", "$NONE$", "B"}, where A is an order and B an order payment,
		/// give _ordersToClose = [A], _orderPaymentsToClose = [B], _ordersQuantity 1 and
		/// _ordersIndex 0.
		/// </summary>
		private void LoadCloseOrders(ActionInfoView actionInfo)
		{
			// A null or empty list returns at once and leaves any existing queues untouched, so
			// the next check always holds.
			if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
			{
				return;
			}

			this.Cursor = Cursors.WaitCursor;

			if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0)
			{
				_ordersIndex = 0;
				_ordersQuantity = 0;
				_ordersToClose = new List<OrderView>();
				_orderPaymentsToClose = new List<OrderPaymentView>();
				for (int i = 0; i < actionInfo.ReferenceIds.Length; i++)
				{
					if (actionInfo.ReferenceIds[i] != "$NONE$")
					{
						// Try to load the order!
                        OrderView order = OrderServiceManager.MyInstance.GetOrder(_currentContext.Login, actionInfo.ReferenceIds[i]);
						if (order != null)
						{
							// Only orders are counted here. Order payments get their own count
							// once all orders have been processed.
							_ordersQuantity++;
							_ordersToClose.Add(order);
						}
						else
						{
							// Try to load the order payment!
                            OrderPaymentView orderPayment = OrderServiceManager.MyInstance.GetOrderPayment(_currentContext.Login, actionInfo.ReferenceIds[i]);
							if (orderPayment != null)
							{
								_orderPaymentsToClose.Add(orderPayment);
							}
						}
					}
				}

				// Empty queues become null, so the other methods only need to check for null or a
				// zero count.
				if (_ordersToClose.Count == 0)
				{
					_ordersToClose = null;
				}

				if (_orderPaymentsToClose.Count == 0)
				{
					_orderPaymentsToClose = null;
				}
			}

			this.Cursor = Cursors.Default;
		}
		#endregion

		#region ValidateCloseOrders
		/// <summary>
		/// Asks the operator about the pending queue. Orders take precedence: payments are only
		/// considered when no order is queued. The singular or plural message is chosen by the
		/// count, e.g. one order gives OrderClose and three give OrdersClose. The return value is
		/// also stored in _closingOrders.
		/// </summary>
		private bool ValidateCloseOrders()
		{
			this.Cursor = Cursors.WaitCursor;

			bool closeOrders = _ordersToClose != null && _ordersToClose.Count > 0;
			// False whenever orders are queued, so at most one queue is asked about per call.
			bool closeOrderPayments = !closeOrders && _orderPaymentsToClose != null && _orderPaymentsToClose.Count > 0;

			StandardMessageBoxEventArgs standardMessageBoxEventArgs = null;
			ValidationView validationResult = null;
			if (closeOrders)
			{
				if (_ordersToClose.Count == 1)
				{
					standardMessageBoxEventArgs = new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.OrderClose),
						ApplicationServiceManager.MyInstance.GetApplicationTitle(), StandardMessageBoxButtons.YesNo,
						StandardMessageBoxIcon.Question, string.Empty);
				}
				else
				{
					standardMessageBoxEventArgs = new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.OrdersClose),
						ApplicationServiceManager.MyInstance.GetApplicationTitle(), StandardMessageBoxButtons.YesNo,
						StandardMessageBoxIcon.Question, string.Empty);
				}
			}
			else if (closeOrderPayments)
			{
				if (_orderPaymentsToClose.Count == 1)
				{
					standardMessageBoxEventArgs = new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.OrderPaymentClose),
						ApplicationServiceManager.MyInstance.GetApplicationTitle(), StandardMessageBoxButtons.YesNo,
						StandardMessageBoxIcon.Question, string.Empty);
				}
				else
				{
					standardMessageBoxEventArgs = new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.OrderPaymentsClose),
						ApplicationServiceManager.MyInstance.GetApplicationTitle(), StandardMessageBoxButtons.YesNo,
						StandardMessageBoxIcon.Question, string.Empty);
				}
			}
			this.Cursor = Cursors.Default;

			// validationResult is never assigned after its declaration, so the confirmation step
			// is reached whenever a message was built.
			HelperClass.ShowValidationViewMessage(this, validationResult);
            if (validationResult == null || validationResult.Value)
			{
				if (standardMessageBoxEventArgs != null)
				{
					this.OnStandardMessageBoxRequired(standardMessageBoxEventArgs);

					// A No answer returns true and leaves both queues in place. Any other answer
					// falls through and discards the queue that was asked about.
					if (standardMessageBoxEventArgs.Result == StandardMessageBoxButtons.No)
					{
						_closingOrders = true;
						return _closingOrders;
					}
				}
			}

			if (closeOrders)
			{
				_ordersIndex = 0;
				_ordersQuantity = 0;
				_ordersToClose = null;
				// After the orders are dropped, the method calls itself so that queued order
				// payments get their own question. The nested call cannot recurse again, because
				// _ordersToClose is now null.
				_closingOrders = ValidateCloseOrders();
				return _closingOrders;
			}
			else if (closeOrderPayments)
			{
				_orderPaymentsToClose = null;
				_closingOrders = false;
				return _closingOrders;
			}
			else
			{
				_closingOrders = false;
				return _closingOrders;
			}
		}
		#endregion

		#region StartFirstCloseOrder
		/// <summary>
		/// Takes the head of the order queue, or of the payment queue once no orders remain, and
		/// makes it the current item through SetCurrent. If that succeeds, the method returns and
		/// leaves the rest of the queue for a later call. If it fails, the method calls itself to
		/// move on to the next item. With both queues empty, neither branch runs, and only
		/// _closingOrders (now false) and the action pad are updated.
		/// </summary>
		private void StartFirstCloseOrder()
		{
			// There is (at least) one order to close
			_closingOrders = (_ordersToClose != null && _ordersToClose.Count > 0) || (_orderPaymentsToClose != null && _orderPaymentsToClose.Count > 0);
            UpdateActionPad();

			// Cleared on every call, whichever queue is served.
			_endOrderTransactionLabel = null;
			if (_ordersToClose != null && _ordersToClose.Count > 0)
			{
				SetLastSelectedId(new ActionInfoView(_ordersToClose[0].Id, _ordersToClose[0].StringRepresentation, ActionPadActionEnum.SelectOrder), _ordersToClose[0].Id);

				// Set the Indicator!
				_ordersIndex++;

				OrderView order = OrderServiceManager.MyInstance.GetOrder(_currentContext.Login, _ordersToClose[0].Id);
				// An order that no longer loads counts as not issued, so it is removed and
				// skipped.
				bool issued = false;
				if (order != null)
				{
					// Once issued, the order is loaded a second time, and its id is recorded for
					// later production of letters and labels.
					issued = SetCurrent(order, false);
                    if (issued)
                    {
						// Get the Order to issue
						_currentIssuingOrder = OrderServiceManager.MyInstance.GetOrder(_currentContext.Login, order.Id);

						// The operation has been succefull issued, then I can add it to the 
						// list of operation to print.
						if (_closedOrderIdsToProduceLettersAndLabels == null)
						{
							_closedOrderIdsToProduceLettersAndLabels = new List<string>();
						}
						if (_currentIssuingOrder != null)
						{
							_closedOrderIdsToProduceLettersAndLabels.Add(_currentIssuingOrder.Id);
						}
                    }
				}

				_ordersToClose.RemoveAt(0);
				if (_ordersToClose.Count == 0)
				{
					_ordersToClose = null;

					if (_orderPaymentsToClose != null && _orderPaymentsToClose.Count > 0)
					{
						// The first order payment after the orders needs its own confirmation,
						// which the payment branch asks for on the next call.
						_callValidateCloseOrderPayments = true;
					}
				}

                if (!issued)
                {
                    // Continues until an order is issued, the queues run out, or the payment
                    // branch stops.
                    StartFirstCloseOrder();
                }
			}
			else if (_orderPaymentsToClose != null && _orderPaymentsToClose.Count > 0)
			{
				// Switches the counter from orders to payments. Example: after 2 of 2 orders, the
				// index (2) reaches the quantity (2), so the quantity becomes the number of
				// payments (say 3) and the index 0.
				if (_ordersIndex >= _ordersQuantity)
				{
					_ordersQuantity = _orderPaymentsToClose.Count;
					_ordersIndex = 0;
				}

				// A true result keeps the queue, and the call that follows serves the first
				// payment because the flag is now cleared. A false result has dropped the
				// payments, so only the pad is refreshed.
				if (_callValidateCloseOrderPayments)
				{
					_callValidateCloseOrderPayments = false;
					if (ValidateCloseOrders())
					{
						StartFirstCloseOrder();
					}
                    else
                    {
                        UpdateActionPad();
                    }
				}
				else
				{
					SetLastSelectedId(new ActionInfoView(_orderPaymentsToClose[0].Id, _orderPaymentsToClose[0].StringRepresentation, ActionPadActionEnum.SelectOrder), _orderPaymentsToClose[0].Id);

					// Set the Indicator!
					_ordersIndex++;

					OrderPaymentView orderPayment = OrderServiceManager.MyInstance.GetOrderPayment(_currentContext.Login, _orderPaymentsToClose[0].Id);
					bool insertOrderPaymentInTransaction = false;
					if (orderPayment != null)
					{
						insertOrderPaymentInTransaction = SetCurrent(orderPayment);
					}

					_orderPaymentsToClose.RemoveAt(0);
					if (_orderPaymentsToClose.Count == 0)
					{
						_orderPaymentsToClose = null;
					}

					// A payment that is missing or could not be inserted is skipped by moving
					// straight on to the next one.
					if (!insertOrderPaymentInTransaction)
					{
						StartFirstCloseOrder();
					}
				}
			}
		}
		#endregion

		#region UpdatePreferences
		/// <summary>
		/// Reloads quantity, date, customer, price category, product and data-carrier defaults only
		/// at transaction end or when no operation is displayed, so an open transaction keeps its
		/// values. The pads are always reloaded. It also refetches the invoice reports used by
		/// DoInvoiceOfTransaction, clears the on-demand invoice flag and re-reads the shift
		/// turnover flag.
		/// </summary>
		private void UpdatePreferences()
		{
			if (_showTransactionEnd || _operationsToDisplay.Count == 0 )
			{
				UpdateContextWithPreferredData(PreferredDataEnum.Quantity | PreferredDataEnum.Date | PreferredDataEnum.B2CCustomer |
					PreferredDataEnum.B2BCustomer | PreferredDataEnum.PriceCategory | PreferredDataEnum.Product | PreferredDataEnum.DataCarrierMode);
			}

			UpdateContextWithPreferredData(PreferredDataEnum.CashDeskPad | PreferredDataEnum.FavoriteCustomPad);
			
			// Refresh the invoice prefereces and reports to invoice
			_invoiceReports = Torvozo.CashDeskServices.TransactionServiceManager.MyInstance.GetInvoiceReportsForEndTransaction(this._currentContext.Login,
                this._currentContext.Shift, this._currentContext.Transaction);
			_invoiceOnDemand = false;

			// Refresh the display Turnover flag
			ShiftPreferenceView shiftPreferenceView = ShiftServiceManager.MyInstance.GetShiftPreference(_currentContext.Login, _currentContext.Shift);
			// A missing shift preference turns the turnover display off.
			_displayShiftTurnover = shiftPreferenceView != null && shiftPreferenceView.DisplayTurnover;

			this.OnPropertyChanged(new PropertyChangedEventArgs("InformationDataTopRight"));
		}
		#endregion

		#region DoDayChange
		/// <summary>
		/// The date is refreshed first, so validity dates and prices are recalculated against the
		/// new day before the pad is redrawn.
		/// </summary>
		public override void DoDayChange()
		{
			UpdateContextWithPreferredData(PreferredDataEnum.Date);

			UpdateCurrentOperationValidityDates();
			UpdateCurrentOperationPrices();
			UpdateActionPad();
		}
		#endregion

		#region StartPaymentProcess
		/// <summary>
		/// When the Discount right is granted, or the right check returns null, a discount
		/// operation from the service is added before payment. If the payment does not complete,
		/// that operation is deleted again by id, but only if it was actually added, so the panel
		/// matches the rolled-back transaction.
		/// </summary>
		private void StartPaymentProcess(ActionInfoView actionInfo)
		{
			ValidationView discountRightValidation = TransactionServiceManager.MyInstance.GetTransactionRight(this._currentContext.Login,
				this._currentContext.Shift, _currentContext.Transaction, TransactionFunctionEnum.Discount);
			ProductOperationView discountProductOperation = null;

			bool discountAdded = false;
            if (discountRightValidation == null || discountRightValidation.Value)
			{
				discountProductOperation = TransactionServiceManager.MyInstance.GetTransactionDiscountProductOperation(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
				if (discountProductOperation != null)
				{
					discountAdded = AddProductOperation(discountProductOperation, false, true);
				}
			}

			bool paymentProcessed = PaymentProcess(actionInfo);
			if (!paymentProcessed && discountProductOperation != null)
			{
				// If the payment is not processed, the transaction
				// is rollbacked, so, all the added operation have
				// to be removed from the CashDesk panel operation.

				if (discountAdded)
				{
					DeleteOperation(discountProductOperation.Id);
				}
			}
		}
		#endregion

		#region PaymentProcess
		/// <summary>
		/// Returns true only when the payments window ends with OK, which also ends the
		/// transaction. Quick-payment actions get a payment type from the matching service call,
		/// using the first reference id or null. A B2B transaction with mandatory payment
		/// operations gets no quick type. Event handlers are attached only around
		/// InitializePaymentManagerFromContext.
		/// </summary>
		private bool PaymentProcess(ActionInfoView actionInfo)
		{
			bool paymentProcessed = false;

			bool mandatoryPaymentOperation = false;

			ClearTransaction();

			// If the cliend is a B2B Customer, there are some mandatory Payment Mode that 
			// the cashier cannot modify, so we have to get this ones.
            if (_currentContext.Transaction != null && !string.IsNullOrEmpty(_currentContext.Transaction.B2BCustomerId))
            {
                PaymentOperationView[] mandatoryPaymentOperations =
                    PaymentOperationServiceManager.MyInstance.GetMandatoryPaymentOperations(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                // Any non-null array, even an empty one, marks the payment as mandatory.
                if (mandatoryPaymentOperations != null)
                {
                    mandatoryPaymentOperation = true;
                }
            }

			using (PaymentsWindowManager paymentsWindowManager = new PaymentsWindowManager())
			{
				PaymentTypeView quickPaymentType = null;
				if (actionInfo.Action == ActionPadActionEnum.QuickPayment || actionInfo.Action == ActionPadActionEnum.QuickPaymentCash
					|| actionInfo.Action == ActionPadActionEnum.QuickPaymentCreditCard
					|| mandatoryPaymentOperation)
				{
					if (!mandatoryPaymentOperation)
					{
						// Derived the payment type from the action!
						string referenceId = null;
						if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0)
						{
							referenceId = actionInfo.ReferenceIds[0];
						}
						if (actionInfo.Action == ActionPadActionEnum.QuickPayment)
						{
							quickPaymentType = PaymentOperationServiceManager.MyInstance.GetPaymentType(_currentContext.Login, referenceId);
						}
						else if (actionInfo.Action == ActionPadActionEnum.QuickPaymentCash)
						{
							quickPaymentType = PaymentOperationServiceManager.MyInstance.GetPaymentTypeForCash(_currentContext.Login, _currentContext.Shift,
								_currentContext.Transaction, referenceId);
						}
						else if (actionInfo.Action == ActionPadActionEnum.QuickPaymentCreditCard)
						{
							quickPaymentType = PaymentOperationServiceManager.MyInstance.GetPaymentTypeForCreditCard(_currentContext.Login, _currentContext.Shift,
								_currentContext.Transaction, referenceId);
						}
					}
					// The secondary-window handler is attached for quick payments and for
					// mandatory payments. The message-box handler and the back reference are
					// attached for quick payments only.
					paymentsWindowManager.SecondaryWindowRequired += new SecondaryWindowEventHandler(PaymentWindowManager_SecondaryWindowRequired);
				}

				if (actionInfo.Action == ActionPadActionEnum.QuickPayment || actionInfo.Action == ActionPadActionEnum.QuickPaymentCash
					|| actionInfo.Action == ActionPadActionEnum.QuickPaymentCreditCard)
				{
					paymentsWindowManager.StandardMessageBoxRequired += new StandardMessageBoxEventHandler(this.PaymentWindowManager_StandardMessageBoxRequired);
					paymentsWindowManager.CashDeskWindowManager = this;
				}

				paymentsWindowManager.InitializePaymentManagerFromContext(this._currentContext, quickPaymentType);

				if (actionInfo.Action == ActionPadActionEnum.QuickPayment || actionInfo.Action == ActionPadActionEnum.QuickPaymentCash
					|| actionInfo.Action == ActionPadActionEnum.QuickPaymentCreditCard)
				{
					// Detaching with a new delegate works because delegates compare equal by
					// target and method. Once this runs, later window events no longer reach these
					// handlers.
					paymentsWindowManager.StandardMessageBoxRequired -= new StandardMessageBoxEventHandler(this.PaymentWindowManager_StandardMessageBoxRequired);
					paymentsWindowManager.CashDeskWindowManager = null;
				}

				if (actionInfo.Action == ActionPadActionEnum.QuickPayment || actionInfo.Action == ActionPadActionEnum.QuickPaymentCash
					|| actionInfo.Action == ActionPadActionEnum.QuickPaymentCreditCard 
					|| mandatoryPaymentOperation)
				{
					paymentsWindowManager.SecondaryWindowRequired -= new SecondaryWindowEventHandler(this.PaymentWindowManager_SecondaryWindowRequired);
				}

                // When the window asks not to be shown, any result other than Cancel is turned
                // into OK, so the payment is treated as complete without displaying the window.
                if (paymentsWindowManager.ShowTheWindow())
				{
					this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(paymentsWindowManager, null));
				}
                else if (paymentsWindowManager.DialogResult != DialogResult.Cancel)
                {
                    paymentsWindowManager.DialogResult = DialogResult.OK;
                }


				// If the Resut is OK, the Paymnet Process ended and it is fine
				if (paymentsWindowManager.DialogResult == DialogResult.OK)
				{
					// Transaction ended, the Cash Desk had to be pre-set under the
					// design level requirements.

                    EndTransaction();
                    UpdateActionPad();

					paymentProcessed = true;
				}
				else
				{
					paymentProcessed = false;
					// Update the Operations in the panel
					if (mandatoryPaymentOperation)
					{
						// After a failed mandatory payment, the panel is refreshed from the
						// transaction data.
						UpdateOperationsToShowWithTransactionData();
					}
				}
			}

			return paymentProcessed;
		}
		#endregion

		#region UpdateInformationData
		/// <summary>
		/// Sets the middle-left and bottom information labels, then raises change notifications for
		/// both. With default values in Adjustment mode, the bottom label shows the accounting date
		/// (date only when the time is midnight, otherwise date and time), then " - ", then the
		/// shift text. In other modes the middle label is empty and the bottom label shows just the
		/// shift text. Otherwise the two given strings are used as they are.
		/// </summary>
		private void UpdateInformationData(bool useDefaultValues, string newData2ndLine, string newData3rdLine)
		{
			if (useDefaultValues)
			{
				if (_currentContext.Login.LoginMode == LoginModeEnum.Adjustment)
				{
					_informationDataMiddleLeft = FindMessage(LocalizationEnum.ShiftAdjustment);
					DateTime dateTime = _currentContext.Shift.AccountingDate;
					if (dateTime.TimeOfDay == TimeSpan.Zero)
					{
						_informationDataBottom = _currentContext.Shift.AccountingDate.ToShortDateString();
					}
					else
					{
						_informationDataBottom = _currentContext.Shift.AccountingDate.ToString();
					}
					_informationDataBottom = _informationDataBottom + " - " + _currentContext.Shift.StringRepresentation;
				}
				else
				{
					_informationDataMiddleLeft = string.Empty;
					_informationDataBottom = _currentContext.Shift.StringRepresentation;
				}
			}
			else
			{
				_informationDataMiddleLeft = newData2ndLine;
				_informationDataBottom = newData3rdLine;
			}

			this.OnPropertyChanged(new PropertyChangedEventArgs("InformationDataMiddleLeft"));
			this.OnPropertyChanged(new PropertyChangedEventArgs("InformationDataBottom"));
		}
		#endregion

		#region UpdateActionPad
		/// <summary>
		/// While the window is still waiting on its constructor or on an action button, or while
		/// the pad is disabled, only _refreshActionPadNeeded is set and the pad is not touched.
		/// Otherwise the buttons are rebuilt and the flag is cleared.
		/// </summary>
		private void UpdateActionPad()
		{
			// If the form is not visible or all request is not finished, 
			// just set that an update is requested and back from this method.
			if (_waitRefreshFromConstructor || _waitActionPadRefreshFromActionButtonClick || !this.CashDeskPad.Enabled)
			{
				this._refreshActionPadNeeded = true;
			}
			else
			{
				HelperClass.UpdateActionPadButtonsGeneric(this._currentContext.Login, this, this.CashDeskPad);
				_refreshActionPadNeeded = false;
			}
		}
		#endregion

		#endregion

		#endregion

	}
	#endregion
}
