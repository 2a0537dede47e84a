/*
 * Dispatches one action-pad request to the handler for its action kind, inside the partial cash
 * desk window manager. DoAction takes an ActionInfoView, sets a wait cursor and switches on its
 * Action. Some cases open lists, object pads or secondary windows. Others flip mode fields for
 * date, time, deposit, ticket medium and frontal feeding; these fields keep their value between
 * calls and drive the action pad buttons. Still others call service managers and show the
 * ValidationView they return. Each case sets a local flag that decides whether the action pad is
 * refreshed at the end.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
using TorvoZo.Windows.Forms;

using Torvozo.CRMApplication;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.Helpers;
using Torvozo.Services;
using Torvozo.Application;
using Torvozo.PresentationLayer;

namespace Torvozo.CashDeskApplication
{
	internal partial class CashDeskWindowManager: Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
	{
		#region Methods

		#region To do action

		/// <summary>
		/// Returns false for a null request or for the selection and feed actions it ignores, and
		/// true once a case has run. buttonUsesBlocked changes how the toggle buttons behave. When
		/// it is true, pressing a button that is already in its plain active mode moves it to the
		/// "AndBlocked" variant. When it is false, the same press turns the mode off.
		/// </summary>
		private Boolean DoAction(ActionInfoView actionInfo, Boolean buttonUsesBlocked)
		{
			// Set to true before the switch; a case clears it when it handles its own display or
			// leaves the pad state alone.
			Boolean updateActionPad;
			Cursor cursor;
			// A null request returns at once, so neither the cursor nor the trace is touched.
			if (actionInfo == null)
			{
				return false;
			}

			// The caller's cursor is kept so it can be put back after the action. It is restored
			// only on the normal return paths of the try block, so if an action throws, the
			// wait cursor stays set.
			cursor = Cursor;
			Cursor = Cursors.WaitCursor;

			if (TraceHelper.UseMethodCallTracking)
			{
				// The entry trace records the action and the blocked flag; the matching leave
				// trace is in the finally block.
				TraceHelper.TraceMethodEntered(System.Reflection.MethodBase.GetCurrentMethod(), actionInfo.Action + ";usesBlocked=" + buttonUsesBlocked);
			}

			try
			{
				// The flag is cleared for every action except ChangeWithQuantity. This happens
				// before the ignore check, so it is cleared even for the actions that return false
				// below.
				if (actionInfo.Action != ActionPadActionEnum.ChangeWithQuantity)
				{
					_withQuantityConcat = false;
				}
				// These actions are not handled by this dispatcher. The cursor is put back and
				// false is returned; the finally block still writes the leave trace.
				if (actionInfo.Action == ActionPadActionEnum.SelectSwatch || actionInfo.Action == ActionPadActionEnum.SelectBarcode || actionInfo.Action == ActionPadActionEnum.SelectRFID || actionInfo.Action == ActionPadActionEnum.ChangeWithQuantity || actionInfo.Action == ActionPadActionEnum.ManualFeed)
				{
					this.Cursor = cursor;
					return false;
				}

				// Null when there is no context or no login. It is used only by the
				// StopOrderCapture calls in the order cases.
				Torvozo.Services.LoginView login = ((this._currentContext != null) && (this._currentContext.Login != null)) ? this._currentContext.Login.GetServicesLogin() : null;
				ValidationView validationView = null;

				updateActionPad = true;
				switch (actionInfo.Action)
				{
					case ActionPadActionEnum.ListAllB2BCustomer:
					case ActionPadActionEnum.ListAllB2CCustomer:
					case ActionPadActionEnum.ListAllCashDrawer:
					case ActionPadActionEnum.ListAllCashDeskGroup:
					case ActionPadActionEnum.ListAllFiscalDevice:
					case ActionPadActionEnum.ListAllCashDesk:
					case ActionPadActionEnum.ListAllPayAccount:
					case ActionPadActionEnum.ListAllSigner:
					case ActionPadActionEnum.ListAllDevice:
					case ActionPadActionEnum.ListAllDeviceGroup:
					case ActionPadActionEnum.ListAllCoder:
					case ActionPadActionEnum.EditCatalog:
					case ActionPadActionEnum.EditPriceCategory:
					case ActionPadActionEnum.EditProductCategory:
					case ActionPadActionEnum.EditConsumerCategory:
					case ActionPadActionEnum.EditValidityCategory:
					case ActionPadActionEnum.EditProduct:
						// List and edit actions open a list view, and the pad is refreshed
						// afterwards.
						this.ShowList(actionInfo);
						break;
					case ActionPadActionEnum.FindB2BCustomer:
					case ActionPadActionEnum.FindB2CCustomer:
					case ActionPadActionEnum.FindCashDrawer:
					case ActionPadActionEnum.FindCashDeskGroup:
					case ActionPadActionEnum.FindFiscalDevice:
					case ActionPadActionEnum.FindCashDesk:
					case ActionPadActionEnum.FindPayAccount:
					case ActionPadActionEnum.FindSigner:
					case ActionPadActionEnum.FindDevice:
					case ActionPadActionEnum.FindDeviceGroup:
					case ActionPadActionEnum.FindCoder:
					case ActionPadActionEnum.ShowCatalog:
					case ActionPadActionEnum.ShowPriceCategory:
					case ActionPadActionEnum.ShowProductCategory:
					case ActionPadActionEnum.ShowConsumerCategory:
					case ActionPadActionEnum.ShowValidityCategory:
					case ActionPadActionEnum.ShowProduct:
						// Find and show actions drop the current transaction before the action pad
						// is shown.
						this.ClearTransaction();
						this.ShowActionPad(actionInfo);
						break;
					case ActionPadActionEnum.DesignateB2BCustomer:
					case ActionPadActionEnum.ListB2BCustomersAsCustomer:
					case ActionPadActionEnum.RemoveB2BCustomerDesignation:
						// The FindOnly right is checked against the current login, shift and
						// transaction before any of the three designation actions runs.
						validationView = B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, B2BCustomerFunctionEnum.FindOnly);
						// The action goes ahead if the right is granted, if no B2B customer is
						// current, or if ReferenceIds is non-empty and does not contain the
						// current customer's Id. Otherwise the current B2B customer is cleared
						// instead. Example: with no right, a current customer "A" and ReferenceIds
						// ["A"], the else branch runs; with ReferenceIds ["B"], the action goes
						// ahead.
						if ((validationView != null && validationView.Value) || (this._b2bCustomer == null || (this._b2bCustomer != null && actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0 && !new List<String>(actionInfo.ReferenceIds).Contains(this._b2bCustomer.Id))))
						{
							switch (actionInfo.Action)
							{
								case ActionPadActionEnum.ListB2BCustomersAsCustomer:
									this.ShowList(actionInfo);
									break;

								case ActionPadActionEnum.RemoveB2BCustomerDesignation:
									this.ClearTransaction();
									this.ShowActionPad(actionInfo);
									break;

								case ActionPadActionEnum.DesignateB2BCustomer:
									this.ShowObjectPadWindow(actionInfo);
									break;
							}
						}
						else
						{
							this.ClearTransaction();
							// The cast selects the B2B overload of SetCurrent.
							this.SetCurrent((B2BCustomerView)null, this._currentContext, true);
						}
						break;
					case ActionPadActionEnum.NewB2BCustomer:
					case ActionPadActionEnum.NewCashDrawer:
					case ActionPadActionEnum.NewCashDeskGroup:
					case ActionPadActionEnum.NewFiscalDevice:
					case ActionPadActionEnum.NewCashDesk:
					case ActionPadActionEnum.NewSigner:
					case ActionPadActionEnum.NewDevice:
					case ActionPadActionEnum.NewDeviceGroup:
					case ActionPadActionEnum.NewCoder:
					case ActionPadActionEnum.NewOrder:
					case ActionPadActionEnum.CreateOrderPayment:
					case ActionPadActionEnum.RevertIssuedTickets:
					case ActionPadActionEnum.CustomerDefaultPriceCategory:
					case ActionPadActionEnum.EditOrder:
					case ActionPadActionEnum.UpdateDataVariables:
					case ActionPadActionEnum.UpdateDataVariablesFromTransaction:
						// Creation and edit actions open an object pad window and leave the action
						// pad as it is.
						updateActionPad = false;
						this.ShowObjectPadWindow(actionInfo);
						break;
					case ActionPadActionEnum.XProtocol:
						updateActionPad = false;
						// The manual letter configuration is validated and its message is shown,
						// but the object pad opens whatever the result.
						validationView = CRMApplicationHelper.ValidateManualLetterConfiguration();
						HelperClass.ShowValidationViewMessage(this, validationView);
						this.ShowObjectPadWindow(actionInfo);
						break;
					case ActionPadActionEnum.ClearDataCarrier:
						updateActionPad = false;
						// With no current B2C customer the object pad opens. With one, the press
						// clears the transaction and the customer instead.
						if (this._b2cCustomer == null)
						{
							this.ShowObjectPadWindow(actionInfo);
						}
						else
						{
							this.ClearTransaction();
							this.SetCurrent((B2CCustomerView)null);
						}
						break;
					case ActionPadActionEnum.ClearTransaction:
						updateActionPad = false;
						// SelectObject receives the whole request. The fast-registration case
						// below reuses this path, putting the new customer's Id in ReferenceIds.
						this.ClearTransaction();
						this.SelectObject(actionInfo);
						break;
					case ActionPadActionEnum.NewFastRegisteredB2CCustomer:
						updateActionPad = false;
						// The same guid is handed to RestoreUserInteraction once the dialog work
						// is done, which pairs the block with its release.
						Guid guid = Guid.NewGuid();
						this.BlockUserInteraction(guid);
						// The current B2C customer is cleared before the data window opens.
						this.SetCurrent((B2CCustomerView)null);
						using (FastB2CCustomersAdditionalDataWindowManager dataWindowManager = new FastB2CCustomersAdditionalDataWindowManager((Torvozo.Services.LoginView)((this._currentContext != null) && (this._currentContext.Login != null) ? this._currentContext.Login.GetServicesLogin () : null), this))
						{
							// The window is shown as a secondary window only when ShowTheWindow
							// returns true.
							if (dataWindowManager.ShowTheWindow())
							{
								this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(dataWindowManager, null));
								// Work goes on only on OK and when both a family Id and a customer
								// Id were chosen.
								if (dataWindowManager.DialogResult == DialogResult.OK && !String.IsNullOrEmpty(dataWindowManager.SelectedFamilyId) && !String.IsNullOrEmpty(dataWindowManager.SelectedB2CCustomerId))
								{
									B2CCustomerView b2cCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(this._currentContext.Login, dataWindowManager.SelectedB2CCustomerId);
									if (b2cCustomer != null)
									{
										// The preferred family is set, its message is shown, and
										// then the customer is read again so the view in use comes
										// after the change.
										validationView = B2CCustomerServiceManager.MyInstance.SetPreferredFamily(this._currentContext.Login, b2cCustomer, dataWindowManager.SelectedFamilyId);
										HelperClass.ShowValidationViewMessage(this, validationView);
										b2cCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(this._currentContext.Login, b2cCustomer.Id);

										// As throughout this method, a null ValidationView counts
										// as success.
										if (validationView == null || validationView.Value)
										{
											ActionInfoView selectCustomer = new ActionInfoView();
											selectCustomer.Action = ActionPadActionEnum.ClearTransaction;
											selectCustomer.ReferenceIds = new String[] { b2cCustomer.Id };
											// DoAction calls itself with a ClearTransaction
											// request that names the new customer, which selects
											// that customer. Afterwards the cash desk pad
											// preferred data is applied.
											this.DoAction(selectCustomer, false);
											this.UpdateContextWithPreferredData(PreferredDataEnum.CashDeskPad);
										}
									}
								}
							}
						}
						this.RestoreUserInteraction(guid);
						break;
					case ActionPadActionEnum.SelectB2BCustomer:
					case ActionPadActionEnum.SelectCashDrawer:
					case ActionPadActionEnum.SelectCashDeskGroup:
					case ActionPadActionEnum.SelectFiscalDevice:
					case ActionPadActionEnum.SelectCashDesk:
					case ActionPadActionEnum.SelectPayAccount:
					case ActionPadActionEnum.SelectSigner:
					case ActionPadActionEnum.Catalog:
					case ActionPadActionEnum.PriceCategory:
					case ActionPadActionEnum.ProductCategory:
					case ActionPadActionEnum.ConsumerCategory:
					case ActionPadActionEnum.ValidityCategory:
					case ActionPadActionEnum.Product:
						// Selection actions clear the transaction and select the object. The pad
						// is not refreshed here.
						updateActionPad = false;
						this.ClearTransaction();
						this.SelectObject(actionInfo);
						break;
					case ActionPadActionEnum.EndCaptureOrder:
						this.ClearTransaction();
						// While an order is being captured, SetCurrent reports whether that
						// stopped the capture. If it did not, the capture is stopped through
						// CRMApplicationHelper with the captured order's Id.
						if (this._capturingOrder != null)
						{
							Boolean orderCaptureStopped = this.SetCurrent(this._capturingOrder, true);
							if (!orderCaptureStopped)
							{
								validationView = CRMApplicationHelper.StopOrderCapture(login, this._capturingOrder.Id);
								HelperClass.ShowValidationViewMessage(this, validationView);
							}
						}
						else
						{
							// With no order being captured, the orders to close are loaded. The
							// automatic letter configuration is checked only when orders or order
							// payments are waiting, and closing starts only when
							// ValidateCloseOrders passes.
							this.LoadCloseOrders(actionInfo);
							if ((this._ordersToClose != null && this._ordersToClose.Count > 0) || (this._orderPaymentsToClose != null && this._orderPaymentsToClose.Count > 0))
							{
								validationView = CRMApplicationHelper.ValidateAutomaticLetterConfiguration();
								HelperClass.ShowValidationViewMessage(this, validationView);
							}
							if (this.ValidateCloseOrders())
							{
								this.StartFirstCloseOrder();
							}
						}
						break;
					case ActionPadActionEnum.ValidityTomorrow:
					case ActionPadActionEnum.ValidityDate:
						this.ClearTransaction();
						// The previous mode decides the toggle result and is restored if the date
						// dialog is cancelled.
						DateMode todayTomorrowPreviousdateMode = this._dateMode;
						
						// The mode starts from Today and the branches below raise it. Tomorrow
						// button: from Tomorrow with blocked it goes to TomorrowAndBlocked; from
						// Tomorrow without blocked, or from TomorrowAndBlocked, it stays Today;
						// from any other mode it goes to Tomorrow.
						this._dateMode = DateMode.Today;
						if (actionInfo.Action == ActionPadActionEnum.ValidityTomorrow)
						{
							if (todayTomorrowPreviousdateMode == DateMode.Tomorrow && buttonUsesBlocked == true)
							{
								this._dateMode = DateMode.TomorrowAndBlocked;
							}
							else if (todayTomorrowPreviousdateMode != DateMode.Tomorrow && todayTomorrowPreviousdateMode != DateMode.TomorrowAndBlocked)
							{
								this._dateMode = DateMode.Tomorrow;
							}
							
							// Only plain Tomorrow writes tomorrow's date. TomorrowAndBlocked keeps
							// the stored start date.
							if (this._dateMode == DateMode.Tomorrow)
							{
								this._lastSelectedValidityStartDate = DateTime.Today.AddDays(1);
							}
						}
						else if (actionInfo.Action == ActionPadActionEnum.ValidityDate)
						{
							if (todayTomorrowPreviousdateMode == DateMode.SpecificDate && buttonUsesBlocked == true)
							{
								this._dateMode = DateMode.SpecificDateAndBlocked;
							}
							else if (todayTomorrowPreviousdateMode != DateMode.SpecificDate && todayTomorrowPreviousdateMode != DateMode.SpecificDateAndBlocked)
							{
								this._dateMode = DateMode.SpecificDate;
							}

							// Only a fresh SpecificDate opens the dialog. A blocked press keeps
							// SpecificDateAndBlocked, and a repeat press drops back to Today.
							if (this._dateMode == DateMode.SpecificDate)
							{
								this._dateMode = DateMode.Today;

								// The pad is refreshed twice. The text and font refresh runs while
								// the mode reads Today, and then only the pressed and blocked
								// states are refreshed with SpecificDate, before the dialog opens.
								HelperClass.UpdateActionPadButtonsGeneric(this._currentContext.Login, this, this.CashDeskPad, HelperClass.UpdateActionPadButtonsEnum.Pressed | HelperClass.UpdateActionPadButtonsEnum.Blocked | HelperClass.UpdateActionPadButtonsEnum.Text | HelperClass.UpdateActionPadButtonsEnum.Font);

								this._dateMode = DateMode.SpecificDate;

								HelperClass.UpdateActionPadButtonsGeneric(this._currentContext.Login, this, this.CashDeskPad, HelperClass.UpdateActionPadButtonsEnum.Pressed | HelperClass.UpdateActionPadButtonsEnum.Blocked);

								// The last argument is false here and true in the time dialog
								// further down, which also sets TimeOnly.
								using (ValidityStartDateWindowManager validityStartDateWindowManager = new ValidityStartDateWindowManager(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation, false))
								{
									this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(validityStartDateWindowManager, null));
									if (validityStartDateWindowManager.DialogResult == DialogResult.OK)
									{
										this._lastSelectedValidityStartDate = validityStartDateWindowManager.SelectedDateTime.Date;

										// A picked date equal to today or tomorrow maps back to
										// Today or Tomorrow, so choosing tomorrow in the dialog
										// ends the same as pressing the Tomorrow button. Any other
										// date keeps SpecificDate.
										if (this._lastSelectedValidityStartDate == DateTime.Today)
										{
											this._dateMode = DateMode.Today;
										}
										else if (this._lastSelectedValidityStartDate == DateTime.Today.AddDays(1))
										{
											this._dateMode = DateMode.Tomorrow;
										}
									}
									else
									{
										// On cancel the earlier mode returns, including its
										// blocked variant.
										this._dateMode = todayTomorrowPreviousdateMode;
									}
								}
							}
						}
						// The current operation is updated after every date press, even when the
						// mode did not change.
						this.UpdateCurrentOperation();
						break;
					case ActionPadActionEnum.ValidityNow:
						this.ClearTransaction();
						// Same toggle pattern on the time mode. From SpecificTime with blocked it
						// goes to SpecificTimeAndBlocked; from SpecificTime without blocked, or
						// from SpecificTimeAndBlocked, it goes to Now; from any other mode it goes
						// to SpecificTime and the time dialog opens.
						TimeMode nowDateTimeMode = this._timeMode;

						this._timeMode = TimeMode.Now;
						if (nowDateTimeMode == TimeMode.SpecificTime && buttonUsesBlocked == true)
						{
							this._timeMode = TimeMode.SpecificTimeAndBlocked;
						}
						else if (nowDateTimeMode != TimeMode.SpecificTime && nowDateTimeMode != TimeMode.SpecificTimeAndBlocked)
						{
							this._timeMode = TimeMode.SpecificTime;
						}
						
						if (this._timeMode == TimeMode.SpecificTime)
						{
							// The pressed state is shown before the modal time dialog opens.
							HelperClass.UpdateActionPadButtonsGeneric(this._currentContext.Login, this, this.CashDeskPad, HelperClass.UpdateActionPadButtonsEnum.Pressed);
							
							using (ValidityStartDateWindowManager validityStartDateWindowManager = new ValidityStartDateWindowManager(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation, true))
							{
								validityStartDateWindowManager.DateTimeType = DateTimeTypeEnum.TimeOnly;
								this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(validityStartDateWindowManager, null));
								if (validityStartDateWindowManager.DialogResult == DialogResult.OK)
								{
									// Only the time of day is kept from the picked value.
									this._lastSelectedValidityStartTime = validityStartDateWindowManager.SelectedDateTime.TimeOfDay;

									// pressed now button if tomorrow mode and a valid time is selected
									if ((this._dateMode == DateMode.Tomorrow || _dateMode == DateMode.TomorrowAndBlocked) && this._lastSelectedValidityStartTime == TimeSpan.Zero)
									{
										this._timeMode = TimeMode.Now;
									}
									// pressed now button if time is now (+/- 1 min)
									else if (Math.Abs((DateTime.Now.TimeOfDay - this._lastSelectedValidityStartTime).TotalMinutes) < 1)
									{
										// Example: at 10:00:30 a picked 10:00 differs by 0.5
										// minute and falls back to Now, while 10:02 stays
										// SpecificTime. The difference is not wrapped around
										// midnight, so 23:59:50 against 00:00 differs by about
										// 1440 minutes.
										this._timeMode = TimeMode.Now;
									}
								}
								else
								{
									// On cancel the earlier time mode returns.
									this._timeMode = nowDateTimeMode;
								}
							}
						}
						this.UpdateCurrentOperation();
						break;
					case ActionPadActionEnum.DepositPrepayment:
						this.ClearTransaction();
						// Deposit toggle: from None it goes to Deposit; from Deposit with blocked
						// it goes to DepositAndBlocked; from Deposit without blocked, or from
						// DepositAndBlocked, it goes back to None.
						DepositMode todayTomorrowDepositMode = this._depositMode;

						this._depositMode = DepositMode.None;
						if (todayTomorrowDepositMode == DepositMode.Deposit && buttonUsesBlocked == true)
						{
							this._depositMode = DepositMode.DepositAndBlocked;
						}
						else if (todayTomorrowDepositMode == DepositMode.None)
						{
							this._depositMode = DepositMode.Deposit;
						}

						// If the mode did not change, the pad refresh and the operation update are
						// both skipped.
						if (todayTomorrowDepositMode == this._depositMode)
						{
							updateActionPad = false;
						}
						else
						{
							// Both deposit variants set the operation's Deposit flag.
							this._currentContext.ProductOperation.Deposit = (this._depositMode == DepositMode.Deposit || this._depositMode == DepositMode.DepositAndBlocked);
							this.UpdateCurrentOperation();
						}
						break;
					case ActionPadActionEnum.SelectTicketMediumSwatch:
					case ActionPadActionEnum.SelectTicketMediumBarcode:
					case ActionPadActionEnum.SelectTicketMediumRFID:
						// Each button maps to one media type; the RFID button maps to Keycard.
						IssuingMediaTypeEnum preferredIssuingMediaType = IssuingMediaTypeEnum.None;
						switch (actionInfo.Action)
						{
							case ActionPadActionEnum.SelectTicketMediumSwatch:
								preferredIssuingMediaType = IssuingMediaTypeEnum.Swatch;
								break;

							case ActionPadActionEnum.SelectTicketMediumBarcode:
								preferredIssuingMediaType = IssuingMediaTypeEnum.Barcode;
								break;

							case ActionPadActionEnum.SelectTicketMediumRFID:
								preferredIssuingMediaType = IssuingMediaTypeEnum.Keycard;
								break;
						}

						TicketMediumTypeMode preferredIssuingMediaTypePreviousMode = this._ticketMediumTypeMode;

						// Unlike the other toggles, pressing the same medium again without blocked
						// keeps it active and does not switch it off. Example: from
						// BarcodeAndBlocked, a Barcode press gives plain Barcode and releases the
						// block; from Barcode with blocked, it gives BarcodeAndBlocked.
						this._ticketMediumTypeMode = TicketMediumTypeMode.Keycard;
						switch (preferredIssuingMediaType)
						{
							case IssuingMediaTypeEnum.Keycard:
								this._ticketMediumTypeMode = TicketMediumTypeMode.Keycard;
								if (preferredIssuingMediaTypePreviousMode == TicketMediumTypeMode.Keycard)
								{
									if (buttonUsesBlocked == true)
									{
										this._ticketMediumTypeMode = TicketMediumTypeMode.KeycardAndBlocked;
									}
								}
								break;

							case IssuingMediaTypeEnum.Barcode:
								this._ticketMediumTypeMode = TicketMediumTypeMode.Barcode;
								if (preferredIssuingMediaTypePreviousMode == TicketMediumTypeMode.Barcode)
								{
									if (buttonUsesBlocked == true)
									{
										this._ticketMediumTypeMode = TicketMediumTypeMode.BarcodeAndBlocked;
									}
								}
								break;

							case IssuingMediaTypeEnum.Swatch:
								this._ticketMediumTypeMode = TicketMediumTypeMode.Swatch;
								if (preferredIssuingMediaTypePreviousMode == TicketMediumTypeMode.Swatch)
								{
									if (buttonUsesBlocked == true)
									{
										this._ticketMediumTypeMode = TicketMediumTypeMode.SwatchAndBlocked;
									}
								}
								break;
						}
						// If nothing changed, there is no service call and no pad refresh.
						if (preferredIssuingMediaTypePreviousMode == this._ticketMediumTypeMode)
						{
							updateActionPad = false;
						}
						else
						{
							validationView = ProductOperationServiceManager.MyInstance.ValidatePreferredIssuingMediaType(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation, preferredIssuingMediaType);
							// Here a null ValidationView counts as failure. On failure the earlier
							// mode is restored and the operation keeps its media type.
							if (validationView != null && validationView.Value)
							{
								this._currentContext.ProductOperation.PreferredIssuingMediaType = preferredIssuingMediaType;
							}
							else
							{
								this._ticketMediumTypeMode = preferredIssuingMediaTypePreviousMode;
								updateActionPad = false;
							}
						}
						break;
					case ActionPadActionEnum.FrontalFeeding:
						// Same toggle pattern as deposit. It only sets ForceManualFeed and does
						// not call UpdateCurrentOperation.
						FrontalFeedingMode previousfrontalFeedingMode = this._frontalFeedingMode;

						this._frontalFeedingMode = FrontalFeedingMode.None;
						if (previousfrontalFeedingMode == FrontalFeedingMode.FrontalFeeding && buttonUsesBlocked == true)
						{
							this._frontalFeedingMode = FrontalFeedingMode.FrontalFeedingAndBlocked;
						}
						else if (previousfrontalFeedingMode == FrontalFeedingMode.None)
						{
							this._frontalFeedingMode = FrontalFeedingMode.FrontalFeeding;
						}

						if (previousfrontalFeedingMode == this._frontalFeedingMode)
						{
							updateActionPad = false;
						}
						else
						{
							this._currentContext.ProductOperation.ForceManualFeed = (this._frontalFeedingMode == FrontalFeedingMode.FrontalFeeding || this._frontalFeedingMode == FrontalFeedingMode.FrontalFeedingAndBlocked);
						}
						break;
					case ActionPadActionEnum.AddOperations:
						this.AddCurrentOperation();
						break;
					case ActionPadActionEnum.DoOrder:
					case ActionPadActionEnum.OrderWithPaymentDetails:
					case ActionPadActionEnum.OrderFollowUp:
					case ActionPadActionEnum.OrderWithoutPaymentDetails:
						// Issuing follow-up is switched off for the whole order handling and
						// switched back on after both branches.
						IssuingManager.EnableIssuingFollowUp(false, this);
						// With no order Id the payment path runs. It is gated only for a B2B
						// customer who must use an order voucher while _b2bEnabled is false; any
						// other customer goes straight to payment.
						if (String.IsNullOrEmpty(this._currentContext.Transaction.OrderId))
						{
							Boolean processOk = false;
							if ((this._b2bCustomer != null && this._b2bCustomer.MustUseOrderVoucher && !this._b2bEnabled))
							{
								// If the last displayed operation is a product operation flagged
								// OrderVoucher, the shift is updated from the voucher and payment
								// does not start, because processOk stays false.
								if (this._operationsToDisplay != null && this._operationsToDisplay.Count > 0 && this._operationsToDisplay[this._operationsToDisplay.Count - 1].Tag is ProductOperationView && ((ProductOperationView)this._operationsToDisplay[this._operationsToDisplay.Count - 1].Tag).OrderVoucher)
								{
									validationView = TransactionServiceManager.MyInstance.BeginPersistence(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction);
									HelperClass.ShowValidationViewMessage(this, validationView);
									Boolean cashDeskUpdateHasBeenOk = validationView == null || validationView.Value;
									if (cashDeskUpdateHasBeenOk)
									{
										validationView = TransactionServiceManager.MyInstance.UpdateShiftFromOrderVoucher(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction);
										HelperClass.ShowValidationViewMessage(this, validationView);
										cashDeskUpdateHasBeenOk = cashDeskUpdateHasBeenOk && (validationView == null || validationView.Value);
									}
									// EndPersistence runs once BeginPersistence has been called,
									// whatever its result, and receives the combined success flag
									// of the steps before it.
									validationView = TransactionServiceManager.MyInstance.EndPersistence(cashDeskUpdateHasBeenOk);
									HelperClass.ShowValidationViewMessage(this, validationView);

									// The pad is refreshed only if the begin, update and end steps
									// all succeeded.
									updateActionPad = cashDeskUpdateHasBeenOk && (validationView == null || validationView.Value);
									this.UpdateOperationsToShowWithTransactionData();
								}
								else
								{
									// Otherwise payment starts only when the WithoutSaleCreate
									// right is granted.
									validationView = TransactionServiceManager.MyInstance.GetTransactionRight(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, TransactionFunctionEnum.WithoutSaleCreate);
									HelperClass.ShowValidationViewMessage(this, validationView);
									processOk = validationView == null || validationView.Value;
								}
							}
							else
							{
								processOk = true;
							}

							if (processOk)
							{
								this.StartPaymentProcess(actionInfo);
							}
						}
						else
						{
							// The order Id is read before SetCurrent clears the current order.
							// When the capture stopped, it is ended on the server, and on success
							// the EditOrder object pad opens.
							String orderId = this._currentContext.Transaction.OrderId;
							Boolean orderCaptureStopped = this.SetCurrent((OrderView)null, false);
							if (orderCaptureStopped)
							{
								validationView = CRMApplicationHelper.StopOrderCapture(login, orderId);
								HelperClass.ShowValidationViewMessage(this, validationView);
								if (validationView == null || validationView.Value)
								{
									ActionInfoView editOrderAction = new ActionInfoView();
									editOrderAction.Action = ActionPadActionEnum.EditOrder;
									this.ShowObjectPadWindow(editOrderAction);
								}
							}
						}
						IssuingManager.EnableIssuingFollowUp(true, this);
						break;
					case ActionPadActionEnum.ShiftHistory:
						using (ShiftHistoryWindowManager shiftHistory = new ShiftHistoryWindowManager(this._currentContext))
						{
							// The back-reference is set only while the history window is open and
							// is cleared afterwards.
							shiftHistory.CashDeskWindowManager = this;

							// The default cursor is shown while the modal window is open, and the
							// wait cursor is set again so the restore at the end of the method
							// still applies.
							this.Cursor = Cursors.Default;
							this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(shiftHistory, null));
							this.Cursor = Cursors.WaitCursor;
							shiftHistory.CashDeskWindowManager = null;
						}
						updateActionPad = true;
						break;
					case ActionPadActionEnum.ReportsOperationsWithRestrictions:
						updateActionPad = false;
						ReportTypeEnum reportType = ReportTypeEnum.Operation;
						// The first ReferenceId is compared with enum names. Example: "Shifts"
						// selects Shifts; an empty or unknown value keeps Operation.
						if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0 && !String.IsNullOrEmpty(actionInfo.ReferenceIds[0]))
						{
							if (actionInfo.ReferenceIds[0] == ReportTypeEnum.Transactions.ToString())
							{
								reportType = ReportTypeEnum.Transactions;
							}
							else if (actionInfo.ReferenceIds[0] == ReportTypeEnum.Shifts.ToString())
							{
								reportType = ReportTypeEnum.Shifts;
							}
						}
						using (ReportsWindowManager reports = new ReportsWindowManager(this._currentContext, reportType))
						{
							this.Cursor = Cursors.Default;
							this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(reports, null));
							this.Cursor = Cursors.WaitCursor;
						}
						break;
					case ActionPadActionEnum.BeginEditOrderPartnerNumber:
						// Ticket issuing starts for the transaction, then the displayed operations
						// are refreshed from the transaction data.
						IssuingManager.StartTransactionTicketsIssuing(this._currentContext, false);
						this.UpdateOperationsToShowWithTransactionData();
						break;
					case ActionPadActionEnum.EndEditOrderPartnerNumber:
						this.BeginStopIssuing();
						break;
					case ActionPadActionEnum.EditPreferences:
						updateActionPad = false;
						this.ClearTransaction();
						using (PreferencePropertySheetWindowManager preferenceWindowManager = new PreferencePropertySheetWindowManager(this._currentContext.Login))
						{
							this.Cursor = Cursors.Default;
							this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(preferenceWindowManager, null));
							this.Cursor = Cursors.WaitCursor;
						}
						// Preferences are reapplied after the preference window closes.
						this.UpdatePreferences();
						break;
					case ActionPadActionEnum.GetOperationFromWristband:
					case ActionPadActionEnum.GetOperationFromRFID:
					case ActionPadActionEnum.GetOperationFromBarcode:
						// Keycard is the default, so the RFID action needs no branch.
						DataCarrierLoadingMediumEnum dataCarrierLoadingMedium = DataCarrierLoadingMediumEnum.Keycard;
						if (actionInfo.Action == ActionPadActionEnum.GetOperationFromWristband)
						{
							dataCarrierLoadingMedium = DataCarrierLoadingMediumEnum.Swatch;
						}
						else if (actionInfo.Action == ActionPadActionEnum.GetOperationFromBarcode)
						{
							dataCarrierLoadingMedium = DataCarrierLoadingMediumEnum.Barcode;
						}
						this.ShowDataCarrierView(dataCarrierLoadingMedium);
						break;
					case ActionPadActionEnum.SelectB2CCustomerCategoryAndPriceCategoryFromReadedDataCarrier:
						// With no data carrier Id on the operation, one is read first; the flag
						// tells the in-transit read apart from the normal one. With an Id already
						// set, the preferred customer, price and carrier data are applied and the
						// product is updated.
						if (String.IsNullOrEmpty(this._currentContext.ProductOperation.DataCarrierId))
						{
							this.ReadAndSelectDataCarrier(false);
						}
						else
						{
							this.UpdateContextWithPreferredData(PreferredDataEnum.B2CCustomer | PreferredDataEnum.B2BCustomer |  PreferredDataEnum.PriceCategory | PreferredDataEnum.DataCarrierMode);
							this.UpdateProductFromCategories();
						}
						break;
					case ActionPadActionEnum.SelectB2CCustomerCategoryAndPriceCategoryFromReadInTransitDataCarrier:
						if (String.IsNullOrEmpty(this._currentContext.ProductOperation.DataCarrierId))
						{
							this.ReadAndSelectDataCarrier(true);
						}
						else
						{
							this.UpdateContextWithPreferredData(PreferredDataEnum.B2CCustomer | PreferredDataEnum.B2BCustomer |  PreferredDataEnum.PriceCategory | PreferredDataEnum.DataCarrierMode);
							this.UpdateProductFromCategories();
						}
						break;
					case ActionPadActionEnum.RecycleInSeries:
						this.ClearTransaction();
						this.DoRecycleInSeries();
						break;
					case ActionPadActionEnum.RecycleDataCarriers:
						this.ClearTransaction();
						this.DoRecycleDataCarriers();
						break;
					case ActionPadActionEnum.EditOperation:
						// Only outside self-service mode, and only for a selected sale or refund
						// operation, is its product operation duplicated.
						if (this._currentContext.Login.LoginMode != LoginModeEnum.SelfService && this.SelectedOperation != null)
						{
							if (this.SelectedOperation.Type == OperationTypeEnum.SaleOperation || this.SelectedOperation.Type == OperationTypeEnum.RefundOperation)
							{
								ProductOperationView productOperation = (ProductOperationView)this.SelectedOperation.Tag;
								if (productOperation != null)
								{
									IssuingManager.DoDuplicateOfOperation(this._currentContext, productOperation);
								}
							}
						}
						break;
					case ActionPadActionEnum.ShowInvoiceOnDemand:
						if (this._lastTransaction != null)
						{
							// The reduced-format reports are fetched and passed to
							// DoInvoiceOfTransaction before the empty check, so the no-report
							// message comes after that call. _invoiceOnDemand is set even when no
							// report is returned.
							this._invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsOnDemandWithReducedFormat(this._currentContext.Login, this._currentContext.Shift, this._lastTransaction);
							this.DoInvoiceOfTransaction(this._lastTransaction);
							if (this._invoiceReports == null || this._invoiceReports.Length == 0)
							{
								HelperClass.ShowInformationMessageBox (this, FindMessage (LocalizationEnum.NoAvailableReport), string.Empty);
							}
							this._invoiceOnDemand = true;
						}
						break;
					case ActionPadActionEnum.ShowFullInvoiceOnDemand:
						if (this._lastTransaction != null)
						{
							// Same flow as above with the standard report format.
							this._invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsOnDemandWithStandardFormat(this._currentContext.Login, this._currentContext.Shift, this._lastTransaction);
							this.DoInvoiceOfTransaction(this._lastTransaction);
							if (this._invoiceReports == null || this._invoiceReports.Length == 0)
							{
								HelperClass.ShowInformationMessageBox (this, FindMessage (LocalizationEnum.NoAvailableReport), string.Empty);
							}
							this._invoiceOnDemand = true;
						}
						break;
					case ActionPadActionEnum.ConnectDisconnect:
						// The button switches between connecting as supervisor and disconnecting,
						// depending on the current login mode.
						if (this._currentContext.Login.LoginMode == LoginModeEnum.Supervisor)
						{
							this.DisconnectSupervisor();
						}
						else
						{
							this.ConnectAsSupervisor();
						}
						break;
					case ActionPadActionEnum.LaunchApplication:
						updateActionPad = false;
						// The first ReferenceId is taken as the path to launch; if it is missing,
						// nothing happens.
						if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0)
						{
							this.LaunchApplicationWithPath(actionInfo.ReferenceIds[0]);
						}
						break;
					case ActionPadActionEnum.OpenCashDrawer:
						updateActionPad = false;
						// The drawer is opened through the service, and its result is shown as a
						// message.
						validationView = CashDrawerServiceManager.MyInstance.OpenCashDrawer(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction);
						HelperClass.ShowValidationViewMessage(this, validationView);
						break;
					case ActionPadActionEnum.ConfigurationOnLine:
						// The configuration, tool and help windows that follow handle their own
						// display, so the pad is not refreshed.
						updateActionPad = false;
						this.ShowOnLineConfiguration();
						break;
					case ActionPadActionEnum.ConfigurationAutomaticLogin:
						updateActionPad = false;
						this.ShowAutoLogonConfiguration();
						break;
					case ActionPadActionEnum.ConfigurationIssuingBehaviour:
						updateActionPad = false;
						this.ShowIssuingConfiguration();
						break;
					case ActionPadActionEnum.ConfigurationLetter:
						updateActionPad = false;
						this.ShowLetterConfiguration();
						break;
					case ActionPadActionEnum.ConfigurationTracing:
						updateActionPad = false;
						this.ShowTraceConfiguration();
						break;
					case ActionPadActionEnum.ConfigurationReceipt:
						updateActionPad = false;
						this.ShowReceiptConfiguration();
						break;
					case ActionPadActionEnum.ConfigurationMailServer:
						updateActionPad = false;
						this.ShowEMailConfiguration();
						break;
					case ActionPadActionEnum.CoderMainentance:
						updateActionPad = false;
						this.ShowCoderMaintenance();
						break;
					case ActionPadActionEnum.UpdateClientSoftware:
						updateActionPad = false;
						this.UpdateSoftware();
						break;
					case ActionPadActionEnum.AboutForm:
						updateActionPad = false;
						this.ShowAboutBox();
						break;
					case ActionPadActionEnum.Help:
						updateActionPad = false;
						this.ShowHelp();
						break;
					case ActionPadActionEnum.TraceWindow:
						updateActionPad = false;
						this.ShowTraceWindow();
						break;
					case ActionPadActionEnum.SendMail:
						updateActionPad = false;
						this.MailTo();
						break;
					case ActionPadActionEnum.PrintVariableTextOnTicket:
						updateActionPad = false;
						this.PrintVariableTextOnTicket();
						break;
					case ActionPadActionEnum.ConfigurationFiscalDevice:
						updateActionPad = false;
						this.ShowFiscalDeviceConfiguration();
						break;
					case ActionPadActionEnum.ConfigurationCustomerDisplay:
						updateActionPad = false;
						this.ShowCustomerDisplayConfiguration();
						break;
					case ActionPadActionEnum.ConfigurationCashDeskPreferences:
						updateActionPad = false;
						this.ShowCashDeskPreferences();
						break;
					case ActionPadActionEnum.ConfigurationSettlement:
						updateActionPad = false;
						this.ShowPaymentTerminalConfiguration();
						break;
					case ActionPadActionEnum.ReconnectToServer:
						updateActionPad = false;
						// After the reconnect attempt, the server status is queried again.
						validationView = OnLineServiceManager.MyInstance.ReconnectServerOffLine();
						HelperClass.ShowValidationViewMessage(this, validationView);
						this.GetServersStatus(true);
						break;

					case ActionPadActionEnum.DoMoneyTransferTransaction:
						updateActionPad = false;

						// Unload is the default; the first ReferenceId can select one of the two
						// named variants by enum name.
						MoneyActionEnum moneyActionEnumTransfer = MoneyActionEnum.Unload;
						if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0 && !String.IsNullOrEmpty(actionInfo.ReferenceIds[0]))
						{
							if (actionInfo.ReferenceIds[0] == MoneyActionEnum.UnloadWithVoidStorage.ToString())
							{
								moneyActionEnumTransfer = MoneyActionEnum.UnloadWithVoidStorage;
							}
							else if (actionInfo.ReferenceIds[0] == MoneyActionEnum.UnloadWithCountedQuantities.ToString())
							{
								moneyActionEnumTransfer = MoneyActionEnum.UnloadWithCountedQuantities;
							}
						}
						this.ShowMoneyWindow(moneyActionEnumTransfer);
						break;

					case ActionPadActionEnum.DoMoneyTakeTransaction:
						updateActionPad = false;

						// Take is the default, with the same name matching as the unload case.
						MoneyActionEnum moneyActionEnumTake = MoneyActionEnum.Take;
						if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0 && !String.IsNullOrEmpty(actionInfo.ReferenceIds[0]))
						{
							if (actionInfo.ReferenceIds[0] == MoneyActionEnum.TakeWithVoidStorage.ToString())
							{
								moneyActionEnumTake = MoneyActionEnum.TakeWithVoidStorage;
							}
							else if (actionInfo.ReferenceIds[0] == MoneyActionEnum.TakeWithInitialStorage.ToString())
							{
								moneyActionEnumTake = MoneyActionEnum.TakeWithInitialStorage;
							}
						}
						this.ShowMoneyWindow(moneyActionEnumTake);
						break;

					default:
						// Unlisted actions do nothing but still return true.
						updateActionPad = false;
						break;
				}

				if (updateActionPad == true)
				{
					UpdateActionPad();
				}
				this.Cursor = cursor;

				// True means a case ran; it does not carry the outcome of the service calls.
				return true;
			}
			finally
			{
				// The leave trace also runs on the early false return and when a case throws.
				if (TraceHelper.UseMethodCallTracking)
				{
					TraceHelper.TraceMethodLeft(System.Reflection.MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
				}
			}
		}

		#endregion

		#endregion
	}
}
