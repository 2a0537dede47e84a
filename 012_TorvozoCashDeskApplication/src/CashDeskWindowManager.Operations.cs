/*
 * Drives the cash desk's edits to the transaction being built: adding the current product
 * operation, re-editing, deleting or cancelling existing ones, cancelling whole transactions, and
 * showing reports for operations and transactions. Each change first goes through a service
 * validation; a null ValidationView counts as success, and any message it carries is shown through
 * HelperClass. Deletions and cancellations run between BeginPersistence and EndPersistence, with
 * issuing follow-up turned off until the work ends. Several methods share a pair of flags so that
 * the enabled actions are refreshed once, by the outermost call, and only if something asked for
 * it. Work that needs extra input runs through an AdditionalDataWindowManager, either as a shown
 * window or without a window via FinishProcess.
 */
#region Using directives

using System;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.PresentationLayer;
using System.ComponentModel;
using Torvozo.CashDeskServices;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using Torvozo.Services;
using TorvoZo.Windows.Forms;
using Torvozo.Application;
using Torvozo.Helpers;
using Torvozo.Internationalization;
using Torvozo.CRMApplication;
using Torvozo.ConfiguratorApplication;

#endregion

namespace Torvozo.CashDeskApplication
{
	internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
	{
		#region New methods

		#region Used Only By The View

		#region AddCurrentOperation

		/// <summary>
		/// Adds the operation being edited to the transaction, asking for confirmation first when
		/// its quantity reaches the threshold. On success a fresh current operation is created, so
		/// the next product starts from an empty entry.
		/// </summary>
		public override void AddCurrentOperation()
		{
			// A fresh id per call pairs this block with the RestoreUserInteraction calls below,
			// including the one on the early return.
			Guid interactionBlockingId = Guid.NewGuid();

			BlockUserInteraction(interactionBlockingId);

			_withQuantityConcat = false;

			// Verification de quantity Threshold

			int quantityThreshold = ProductOperationServiceManager.MyInstance.GetQuantityThreshold(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

			// A negative threshold turns the check off. The absolute value makes returns count
			// too: with a threshold of 10, a quantity of -12 gives 12 >= 10, so the question is
			// asked. A threshold of 0 asks for every quantity.
			if (quantityThreshold >= 0 && Math.Abs(_currentContext.ProductOperation.Quantity) >= quantityThreshold)
			{
				StandardMessageBoxEventArgs e = new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.QuantityThreshold), ApplicationServiceManager.MyInstance.GetApplicationTitle(),
					StandardMessageBoxButtons.YesNo, StandardMessageBoxIcon.Question,
					FindMessage(LocalizationEnum.Quantity) + LocalizedText.Colon + " " + _currentContext.ProductOperation.Quantity.ToString());

				// The wait cursor is dropped while the question is on screen and set again after a
				// Yes answer.
				Cursor = Cursors.Default;
				OnStandardMessageBoxRequired(e);

				// A No answer leaves the current operation as it is and gives back user
				// interaction before leaving.
				if (e.Result == StandardMessageBoxButtons.No)
				{
					RestoreUserInteraction(interactionBlockingId);
					return;
				}
				Cursor = Cursors.WaitCursor;
			}

			// Only the outermost caller takes charge of the refresh: if another user action
			// already set the wait flag, this call leaves both flags alone and does no refresh of
			// its own.
			bool enableUpdateEnabledActions = !_waitEnabledActionsRefreshFromUserAction;

			if (enableUpdateEnabledActions)
			{
				// The need flag is cleared here so that the check after the work sees only
				// requests made during this call.
				_refreshEnabledActionsNeeded = false;
				_waitEnabledActionsRefreshFromUserAction = true;
			}

			// The current operation goes in with no forced issuing and as a normal operation, not
			// a discount.
			if (AddProductOperation(_currentContext.ProductOperation, false, false))
			{
				CreateNewCurrentProductOperation();
			}

			// After the work, the outermost caller releases the flag and runs a single
			// UpdateEnabledActions, and only if something during the add set
			// _refreshEnabledActionsNeeded.
			if (enableUpdateEnabledActions)
			{
				_waitEnabledActionsRefreshFromUserAction = false;
				if (_refreshEnabledActionsNeeded)
				{
					UpdateEnabledActions(false);
				}
			}

			RestoreUserInteraction(interactionBlockingId);
		}

		#endregion

		#region AddProductOperation

		/// <summary>
		/// Adds one product operation through the additional data process and returns true only if
		/// that process ends with DialogResult.OK. The current operation goes straight in, using
		/// the current price calculator. Any other operation must first pass the service's
		/// validation, and if it fails nothing more is done and the result is false.
		/// </summary>
		private bool AddProductOperation(ProductOperationView productOperation, bool forceIssuing, bool discountOperation)
		{
			Guid interactionBlockingId = Guid.NewGuid();

			BlockUserInteraction(interactionBlockingId);

			bool result = false;
			AdditionalDataWindowManager wm = null;

			if (productOperation == _currentContext.ProductOperation)
			{
				wm = new AdditionalDataWindowManager(_currentContext, _currentProductOperationPriceCalculator, discountOperation);
			}
			else
			{
				ValidationView validationView = TransactionServiceManager.MyInstance.ValidateProductOperation(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, productOperation);

				HelperClass.ShowValidationViewMessage(this, validationView);

				if (validationView == null || validationView.Value)
				{
					wm = new AdditionalDataWindowManager(_currentContext, productOperation, false, discountOperation);
				}
			}

			if (wm != null)
			{
				// With forced issuing the user cannot cancel the additional data step.
				wm.CancelEnabled = !forceIssuing;
				wm.ForceIssuing = forceIssuing;

				// When the window has something to show it runs as a dialog; otherwise
				// FinishProcess runs without a window and its result is turned into OK or Cancel.
				// The message box handler is attached only for that call, so any prompts it raises
				// still reach the user.
				if (wm.ShowTheWindow())
				{
					Cursor = Cursors.Default;
					ShowAdditionalDataWindowManager(wm, false);
					Cursor = Cursors.WaitCursor;
				}
				else
				{
					wm.StandardMessageBoxRequired += new StandardMessageBoxEventHandler(AdditionalDataWindowManager_StandardMessageBoxRequired);

					if (wm.FinishProcess(false))
					{
						wm.DialogResult = DialogResult.OK;
					}
					else
					{
						wm.DialogResult = DialogResult.Cancel;
					}

					wm.StandardMessageBoxRequired -= new StandardMessageBoxEventHandler(AdditionalDataWindowManager_StandardMessageBoxRequired);
				}

				// Only a successful add hides the transaction end and refreshes the shown
				// operations and the B2B customer info. The action pad is refreshed either way.
				if (wm.DialogResult == DialogResult.OK)
				{
					_showTransactionEnd = false;
					UpdateOperationsToShowWithTransactionData();
					OnPropertyChanged(new PropertyChangedEventArgs("B2BCustomerInfo"));
				}
				UpdateActionPad();
				result = wm.DialogResult == DialogResult.OK;
				wm.Dispose();

				// The window manager is disposed, then a full collection runs, finalizers are
				// waited on, and a second collection follows.
				GC.Collect();
				GC.WaitForPendingFinalizers();
				GC.Collect();
			}

			RestoreUserInteraction(interactionBlockingId);

			return result;
		}

		#endregion

		#region AddProductOperations

		/// <summary>
		/// Adds several operations in order and stops at the first one that fails, returning false.
		/// Operations added before that point stay in the transaction. A null or empty array does
		/// nothing and returns true.
		/// </summary>
		private bool AddProductOperations(ProductOperationView[] productOperations, bool forceIssuing)
		{
			if (productOperations != null && productOperations.Length > 0)
			{
				Cursor previousCursor = Cursor;

				Cursor = Cursors.WaitCursor;

				// Gestion des B2BCustomers

				B2BCustomerView[] b2BCustomers = B2BCustomerServiceManager.MyInstance.GetB2BCustomers(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, productOperations[0]);

				if (b2BCustomers != null && b2BCustomers.Length == 1)
				{
					ValidationView validationView = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, productOperations[0], b2BCustomers[0]);

					HelperClass.ShowValidationViewMessage(this, validationView);

					// A failed customer validation stops the whole batch before any operation is
					// added, and the caller's cursor is put back.
					if (validationView != null && !validationView.Value)
					{
						Cursor = previousCursor;
						return false;
					}

					SetCurrent(b2BCustomers[0], new Context(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, productOperations[0]), true);
				}

				foreach (ProductOperationView spo in productOperations)
				{
					if (!AddProductOperation(spo, forceIssuing, false))
					{
						Cursor = previousCursor;
						return false;
					}
				}

				Cursor = previousCursor;

				return true;
			}

			return true;
		}

		#endregion

		#region AdditionalDataWindowManager_StandardMessageBoxRequired

		/// <summary>
		/// Passes message box requests from a window manager that runs without a window on to this
		/// manager's listeners, with the normal cursor while the box is up, and then puts back
		/// whatever cursor was active.
		/// </summary>
		private void AdditionalDataWindowManager_StandardMessageBoxRequired(object sender, StandardMessageBoxEventArgs e)
		{
			Cursor previousCursor = Cursor;

			Cursor = Cursors.Default;
			OnStandardMessageBoxRequired(e);
			Cursor = previousCursor;
		}

		#endregion

		#region EditOperation

		/// <summary>
		/// Moves an existing product operation back into the current operation editor so it can be
		/// changed, then deletes the original from the list. Nothing happens unless the id is
		/// known, the entry is a product operation, and the service allows its removal.
		/// </summary>
		public override void EditOperation(string operationId)
		{
			// Si on edite une operation, on annule le regroupement pour la prochaine

			if (_withQuantityConcat)
			{
				_withQuantityConcat = false;
			}

			// Uses the same single-refresh guard as AddCurrentOperation; the nested
			// DeleteOperation sees the flag already set and leaves the refresh to this call.
			bool localEnableUpdateEnabledActions = !_waitEnabledActionsRefreshFromUserAction;

			if (localEnableUpdateEnabledActions)
			{
				_refreshEnabledActionsNeeded = false;
				_waitEnabledActionsRefreshFromUserAction = true;
			}

			Operation operation =
				_operations != null && _operations.ContainsKey(operationId) && _operations[operationId] != null
				? _operations[operationId] : null;

			if (operation != null)
			{
				ProductOperationView productOperation = operation.Tag as ProductOperationView;

				if (productOperation != null)
				{
					ValidationView validationView = TransactionServiceManager.MyInstance.ValidateRemoveProductOperation(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, productOperation);

					HelperClass.ShowValidationViewMessage(this, validationView);

					if (validationView == null || validationView.Value)
					{
						// The customer, catalog, price category and product of the original
						// operation are made current before its other values are copied in.
						SetCurrent(B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, productOperation.B2CCustomerId));
						SetCurrent(ProductOperationServiceManager.MyInstance.GetCatalog(_currentContext.Login, productOperation.CatalogId), false);
						SetCurrent(ProductOperationServiceManager.MyInstance.GetPriceCategory(_currentContext.Login, productOperation.PriceCategoryId), true);
						SetCurrent(ProductOperationServiceManager.MyInstance.GetProduct(_currentContext.Login, productOperation.ProductId));

						// Each mode copied below keeps its Blocked variant if it already had one;
						// otherwise it takes the plain value that matches the operation. For
						// example, DepositAndBlocked stays as it is for a deposit operation but
						// becomes None when the operation is not a deposit.
						_depositMode =
						productOperation.Deposit
						? _depositMode == DepositMode.DepositAndBlocked ? DepositMode.DepositAndBlocked : DepositMode.Deposit
						: DepositMode.None;

						_currentContext.ProductOperation.Deposit = productOperation.Deposit;

						_lastSelectedValidityStartDate = productOperation.ValidityStartDate.Date;

						// The date is matched against today and tomorrow; any other day becomes
						// SpecificDate, keeping its Blocked variant if set.
						_dateMode =
						_lastSelectedValidityStartDate == DateTime.Today
						? DateMode.Today
						: _lastSelectedValidityStartDate == DateTime.Today.AddDays(1)
						? _dateMode == DateMode.TomorrowAndBlocked ? DateMode.TomorrowAndBlocked : DateMode.Tomorrow
						: _dateMode == DateMode.SpecificDateAndBlocked ? DateMode.SpecificDateAndBlocked : DateMode.SpecificDate;

						_lastSelectedValidityStartTime = productOperation.ValidityStartDate.TimeOfDay;

						// Time becomes Now for a tomorrow date at midnight, or when the stored
						// time is within one minute of the clock. For example, at 14:30:20 a start
						// of 14:30:00 is 0.33 minutes away, so the mode is Now. Anything else
						// becomes SpecificTime, keeping its Blocked variant if set.
						_timeMode =
						(_dateMode == DateMode.Tomorrow || _dateMode == DateMode.TomorrowAndBlocked) && _lastSelectedValidityStartTime == TimeSpan.Zero ||
						Math.Abs((DateTime.Now.TimeOfDay - _lastSelectedValidityStartTime).TotalMinutes) < 1
						? TimeMode.Now
						: (_timeMode == TimeMode.SpecificTimeAndBlocked ? TimeMode.SpecificTimeAndBlocked : TimeMode.SpecificTime);

						switch (productOperation.PreferredIssuingMediaType)
						{
							case IssuingMediaTypeEnum.Keycard:
								_ticketMediumTypeMode = _ticketMediumTypeMode == TicketMediumTypeMode.KeycardAndBlocked ? TicketMediumTypeMode.KeycardAndBlocked : TicketMediumTypeMode.Keycard;
								break;
							case IssuingMediaTypeEnum.Barcode:
								_ticketMediumTypeMode = _ticketMediumTypeMode == TicketMediumTypeMode.BarcodeAndBlocked ? TicketMediumTypeMode.BarcodeAndBlocked : TicketMediumTypeMode.Barcode;
								break;
							case IssuingMediaTypeEnum.Swatch:
								_ticketMediumTypeMode = _ticketMediumTypeMode == TicketMediumTypeMode.SwatchAndBlocked ? TicketMediumTypeMode.SwatchAndBlocked : TicketMediumTypeMode.Swatch;
								break;
							case IssuingMediaTypeEnum.TicketMedium:
								_ticketMediumTypeMode = _ticketMediumTypeMode == TicketMediumTypeMode.KeycardAndBlocked ? TicketMediumTypeMode.KeycardAndBlocked : TicketMediumTypeMode.Keycard;
								break;
						}

						_currentContext.ProductOperation.PreferredIssuingMediaType = productOperation.PreferredIssuingMediaType;

						_frontalFeedingMode =
						productOperation.ForceManualFeed
						? _frontalFeedingMode == FrontalFeedingMode.FrontalFeedingAndBlocked ? FrontalFeedingMode.FrontalFeedingAndBlocked : FrontalFeedingMode.FrontalFeeding
						: FrontalFeedingMode.None;

						_currentContext.ProductOperation.ForceManualFeed = productOperation.ForceManualFeed;

						// The quantity is copied last, and its change is announced before the
						// current operation is refreshed.
						_currentContext.ProductOperation.Quantity = productOperation.Quantity;

						OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationQuantity"));

						UpdateCurrentOperation();

						// The original operation is removed only after all its values have been
						// copied into the current operation.
						DeleteOperation(operationId);
					}
				}
			}

			if (localEnableUpdateEnabledActions)
			{
				_waitEnabledActionsRefreshFromUserAction = false;
				if (_refreshEnabledActionsNeeded)
				{
					UpdateEnabledActions(false);
				}
			}
		}

		#endregion

		#region ShowOperationDetails

		/// <summary>
		/// Shows the stored report for one operation in the list. The report comes from the product
		/// service or the payment service, depending on the kind of object in the operation's Tag.
		/// The transaction is loaded only when the operation carries an identifier; otherwise null
		/// is passed to the report call.
		/// </summary>
		public override void ShowOperationDetails(string operationId)
		{
			// Si on edite une operation, on annule le regroupement pour la prochaine

			if (_withQuantityConcat)
			{
				_withQuantityConcat = false;
			}

			ReportDocument report = null;

			TransactionView transaction = null;

			Operation operation = _operations[operationId];

			if (operation != null)
			{
				Cursor = Cursors.WaitCursor;

				if (operation.TransactionIdentifier != null && operation.TransactionIdentifier.Length > 0)
				{
					transaction = TransactionServiceManager.MyInstance.GetTransaction(_currentContext.Login, operation.TransactionIdentifier);
				}

				ProductOperationView productOperation = operation.Tag as ProductOperationView;

				if (productOperation != null)
				{
					// If the Tag is neither a product nor a payment operation, report stays null
					// and that null is passed to ShowReportWindow.
					report = ProductOperationServiceManager.MyInstance.GetProductReport(_currentContext.Login, _currentContext.Shift, transaction, productOperation);
				}
				else
				{
					PaymentOperationView paymentOperation = operation.Tag as PaymentOperationView;
					if (paymentOperation != null)
					{
						report = PaymentOperationServiceManager.MyInstance.GetPaymentReport(_currentContext.Login, _currentContext.Shift, transaction, paymentOperation);
					}
				}

				HelperClass.ShowReportWindow(_currentContext, this, ReportTypeEnum.Get, report);
				Cursor = Cursors.Default;
			}
		}

		#endregion

		#region ShowTransactionDetails

		/// <summary>
		/// Shows the report for a whole transaction. A null or empty id does nothing, not even a
		/// cursor change, and an unknown transaction opens no window.
		/// </summary>
		public override void ShowTransactionDetails(string transactionId)
		{
			ReportDocument report = null;

			if (transactionId != null && transactionId.Length > 0)
			{
				Cursor = Cursors.WaitCursor;

				TransactionView transaction = TransactionServiceManager.MyInstance.GetTransaction(_currentContext.Login, transactionId);

				if (transaction != null)
				{
					report = TransactionServiceManager.MyInstance.GetTransactionReport(_currentContext.Login, _currentContext.Shift, transaction);

					HelperClass.ShowReportWindow(_currentContext, this, ReportTypeEnum.Get, report);
				}

				Cursor = Cursors.Default;
			}
		}

		#endregion

		#region DeleteOperation

		/// <summary>
		/// Deletes or cancels a product operation that belongs to the current transaction. Payment
		/// operations and unknown ids are ignored. The query always cancels any grouping of
		/// quantities into the next operation.
		/// </summary>
		public override void DeleteOperation(string operationId)
		{
			_withQuantityConcat = false;

			if (
				!string.IsNullOrEmpty(operationId) && _operations != null && _operations.ContainsKey(operationId) &&
				_operations[operationId] != null && _operations[operationId].Tag is ProductOperationView
				)
			{
				bool enableUpdateEnabledActions = !_waitEnabledActionsRefreshFromUserAction;

				if (enableUpdateEnabledActions)
				{
					_refreshEnabledActionsNeeded = false;
					_waitEnabledActionsRefreshFromUserAction = true;
				}

				// Passing the current transaction's id keeps DeleteProductOperationView from
				// switching to another transaction's B2B customer, and CancelProduct is the mode
				// used if it ends up cancelling.
				DeleteProductOperationView(_currentContext.Transaction.Id, (ProductOperationView)_operations[operationId].Tag, ProductCancellationModeEnum.CancelProduct);

				if (enableUpdateEnabledActions)
				{
					_waitEnabledActionsRefreshFromUserAction = false;
					if (_refreshEnabledActionsNeeded)
					{
						UpdateEnabledActions(false);
					}
				}
			}
		}

		#endregion

		#region DeleteProductOperationView

		/// <summary>
		/// Removes or cancels a product operation inside one persistence session.
		/// initialTransactionId names the transaction the operation came from; when it differs from
		/// the current one, that transaction's B2B customer is validated and made current, or the
		/// customer is cleared if it has none. Whether every step succeeded is passed to
		/// EndPersistence, and only on success is the display refreshed.
		/// </summary>
		internal void DeleteProductOperationView(string initialTransactionId, ProductOperationView operationToDelete, ProductCancellationModeEnum mode)
		{
			if (operationToDelete == null) { return; }

			Cursor previousCursor = Cursor;

			Cursor = Cursors.WaitCursor;

			// Issuing follow-up stays off until the persistence session has ended, and is turned
			// back on at the end on every path.
			IssuingManager.EnableIssuingFollowUp(false, this);

			ValidationView validationView = TransactionServiceManager.MyInstance.BeginPersistence(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);

			HelperClass.ShowValidationViewMessage(this, validationView);

			if (validationView == null || validationView.Value)
			{
				// Gestion des B2BCustomers

				if (initialTransactionId != _currentContext.Transaction.Id)
				{
					TransactionView initialTransaction = TransactionServiceManager.MyInstance.GetTransaction(_currentContext.Login, initialTransactionId);

					if (initialTransaction != null && !string.IsNullOrEmpty(initialTransaction.B2BCustomerId))
					{
						B2BCustomerView b2BCustomer = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, initialTransaction.B2BCustomerId);

						validationView = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, b2BCustomer);

						HelperClass.ShowValidationViewMessage(this, validationView);

						if (validationView == null || validationView.Value)
						{
							SetCurrent(b2BCustomer, _currentContext, true);
						}
					}
					else
					{
						SetCurrent((B2BCustomerView)null, _currentContext, true);
					}
				}

				if (validationView == null || validationView.Value)
				{
					// Gestion des suppressions et annulations

					bool isDeletion =
						(initialTransactionId == _currentContext.Transaction.Id) &&
						SelectedOperation != null &&
						operationToDelete.Id == SelectedOperation.Identifier;

					if (isDeletion)
					{
						ProductOperationDeletionModeEnum ?spoDeletionMode = TransactionServiceManager.MyInstance.GetProductOperationDeletionMode(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, operationToDelete);

						isDeletion = spoDeletionMode.HasValue && spoDeletionMode.Value == ProductOperationDeletionModeEnum.Deletion;
					}

					if (isDeletion)
					{
						validationView = TransactionServiceManager.MyInstance.ValidateRemoveProductOperation(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, operationToDelete);

						HelperClass.ShowValidationViewMessage(this, validationView);

						if (validationView == null || validationView.Value)
						{
							validationView = TransactionServiceManager.MyInstance.RemoveProductOperation(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, operationToDelete);

							HelperClass.ShowValidationViewMessage(this, validationView);
						}
					}
					else
					{
						validationView = TransactionServiceManager.MyInstance.ValidateCancelProductOperation(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, operationToDelete, mode);

						HelperClass.ShowValidationViewMessage(this, validationView);

						if (validationView == null || validationView.Value)
						{
							// Cancelling can return follow-up operations that need extra data.
							// Cancelling that window turns the whole result into a failure, so
							// EndPersistence is told it did not succeed.
							ProductOperationView[] cancelledOperations = TransactionServiceManager.MyInstance.CancelProductOperation(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, operationToDelete, mode);

							if (cancelledOperations != null && cancelledOperations.Length > 0)
							{
								bool cancelWasClicked;

								HandleAdditionalDataForCancellation(cancelledOperations, out cancelWasClicked);

								if (cancelWasClicked)
								{
									validationView = new ValidationView(false);
								}
							}
						}
					}

					// When a deleted operation was an order voucher, the current operation takes
					// over the order voucher flag, but only if the earlier steps succeeded.
					if (operationToDelete.OrderVoucher && !_currentContext.ProductOperation.OrderVoucher)
					{
						if (validationView == null || validationView.Value)
						{
							_currentContext.ProductOperation.OrderVoucher = true;
						}
					}
				}
			}

			// EndPersistence gets the success of the last step that set validationView; its own
			// result is only shown and does not change the refresh below.
			ValidationView validationView2 = TransactionServiceManager.MyInstance.EndPersistence(validationView == null || validationView.Value);

			HelperClass.ShowValidationViewMessage(this, validationView2);

			if (validationView == null || validationView.Value)
			{
				_showTransactionEnd = false;

				UpdateOperationsToShowWithTransactionData();

				UpdateActionPad();

				// B2B customer info is announced only when the customer could have changed, that
				// is, when the operation came from another transaction.
				if (initialTransactionId != _currentContext.Transaction.Id)
				{
					OnPropertyChanged(new PropertyChangedEventArgs("B2BCustomerInfo"));
				}
			}

			IssuingManager.EnableIssuingFollowUp(true, this);

			Cursor = previousCursor;
		}

		#endregion

		#region HandleAdditionalDataForCancellation

		/// <summary>
		/// Runs the additional data step for operations just cancelled and reports through the out
		/// flag whether the user cancelled it. On OK, if the context ends operations automatically,
		/// ticket issuing starts for each cancelled operation.
		/// </summary>
		private void HandleAdditionalDataForCancellation(ProductOperationView[] cancelledOperations, out bool cancelWasClicked)
		{
			using (AdditionalDataWindowManager wm = new AdditionalDataWindowManager(_currentContext, cancelledOperations, false))
			{
				if (wm.ShowTheWindow())
				{
					Cursor = Cursors.Default;
					ShowAdditionalDataWindowManager(wm, false);
					Cursor = Cursors.WaitCursor;
				}
				else
				{
					wm.StandardMessageBoxRequired += new StandardMessageBoxEventHandler(AdditionalDataWindowManager_StandardMessageBoxRequired);

					if (wm.FinishProcess(false))
					{
						wm.DialogResult = DialogResult.OK;
					}
					else
					{
						wm.DialogResult = DialogResult.Cancel;
					}

					wm.StandardMessageBoxRequired -= new StandardMessageBoxEventHandler(AdditionalDataWindowManager_StandardMessageBoxRequired);
				}

				// Any result other than OK, from the window or from FinishProcess, counts as a
				// user cancel.
				if (wm.DialogResult == DialogResult.OK)
				{
					cancelWasClicked = false;

					if (IssuingManager.IsAutomaticEndOfOperation(_currentContext))
					{
						foreach (ProductOperationView cancelledOperation in cancelledOperations)
						{
							IssuingManager.StartTicketsIssuing(_currentContext, cancelledOperation);
						}
					}
				}
				else
				{
					cancelWasClicked = true;
				}
			}

			GC.Collect();
			GC.WaitForPendingFinalizers();
			GC.Collect();
		}

		#endregion

		#region CancelTransactionView

		/// <summary>
		/// Cancels a whole transaction after checks and up to two questions, and sets
		/// cancellationWasCancelled when nothing was cancelled. That happens with a null
		/// transaction, a failed validation, a Cancel answer, a transaction with no operations when
		/// payments are asked about, or a cancel in the additional data step.
		/// </summary>
		internal void CancelTransactionView(TransactionView transactionToCancel, bool askIfCancelPayments,
		                                    out bool cancellationWasCancelled)
		{
			cancellationWasCancelled = false;

			if (transactionToCancel == null)
			{
				cancellationWasCancelled = true;
				return;
			}

			Cursor previousCursor = Cursor;

			Cursor = Cursors.WaitCursor;

			ValidationView validationView = ShiftServiceManager.MyInstance.
				ValidateCancelTransaction(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, transactionToCancel);

			HelperClass.ShowValidationViewMessage(this, validationView);

			if (validationView != null && !validationView.Value)
			{
				cancellationWasCancelled = true;
				Cursor = previousCursor;
				return;
			}

			TransactionCancellationModeEnum cancellationMode = TransactionCancellationModeEnum.Default;
			StandardMessageBoxEventArgs e;

			// Only a cashier with the cancel right is asked about negative sales: Yes gives
			// NegativeSales, No keeps Default, and Cancel aborts.
			if (_currentContext.Login.LoginMode == LoginModeEnum.Cashier)
			{
				validationView = LoginServiceManager.MyInstance.
					GetLoginRight(_currentContext.Login, LoginFunctionEnum.CancelTransaction);

				if (validationView.Value)
				{
					e = new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.AskForNegativeSales), ApplicationServiceManager.MyInstance.GetApplicationTitle(),
						StandardMessageBoxButtons.YesNoCancel, StandardMessageBoxIcon.Question);

					OnStandardMessageBoxRequired(e);

					if (e.Result == StandardMessageBoxButtons.Cancel)
					{
						cancellationWasCancelled = true;
						Cursor = previousCursor;
						return;
					}
					
					if (e.Result == StandardMessageBoxButtons.Yes)
					{
						cancellationMode = TransactionCancellationModeEnum.NegativeSales;
					}
				}
			}

			// The payments question is asked only when the transaction has both products and
			// payments. Yes widens the mode to CancelProductAndPayment, or to its NegativeSales
			// variant if negative sales was chosen; No keeps the earlier mode. For example, Yes
			// then Yes gives CancelProductAndPaymentWithNegativeSales.
			if (askIfCancelPayments)
			{
				ProductOperationView[] productOperations = TransactionServiceManager.MyInstance.GetProductOperations(_currentContext.Login, _currentContext.Shift, transactionToCancel);
				PaymentOperationView[] paymentOperations = TransactionServiceManager.MyInstance.GetPaymentOperations(_currentContext.Login, _currentContext.Shift, transactionToCancel);

				if (productOperations != null && productOperations.Length > 0 && paymentOperations != null && paymentOperations.Length > 0)
				{
					e = new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.AskForCancellingTransactionWithPayments),
						ApplicationServiceManager.MyInstance.GetApplicationTitle(),
						StandardMessageBoxButtons.YesNoCancel,
						StandardMessageBoxIcon.Question);

					OnStandardMessageBoxRequired(e);

					if (e.Result == StandardMessageBoxButtons.Cancel)
					{
						cancellationWasCancelled = true;
						Cursor = previousCursor;
						return;
					}

					if (e.Result == StandardMessageBoxButtons.Yes)
					{
						cancellationMode = cancellationMode == TransactionCancellationModeEnum.Default ? TransactionCancellationModeEnum.CancelProductAndPayment : TransactionCancellationModeEnum.CancelProductAndPaymentWithNegativeSales;
					}
				}
				else if (productOperations != null && productOperations.Length > 0)
				{
					// Products without payments get the widened mode without a question.
					cancellationMode = cancellationMode == TransactionCancellationModeEnum.Default ? TransactionCancellationModeEnum.CancelProductAndPayment : TransactionCancellationModeEnum.CancelProductAndPaymentWithNegativeSales;
				}
				else if (paymentOperations != null && paymentOperations.Length > 0)
				{
					// With payments only, the mode is CancelProductAndPayment whatever was
					// answered about negative sales.
					cancellationMode = TransactionCancellationModeEnum.CancelProductAndPayment;
				}
				else
				{
					cancellationWasCancelled = true;
					Cursor = previousCursor;
					return;
				}
			}

			IssuingManager.EnableIssuingFollowUp(false, this);

			validationView = TransactionServiceManager.MyInstance.BeginPersistence(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);

			HelperClass.ShowValidationViewMessage(this, validationView);

			if (validationView == null || validationView.Value)
			{
				// Gestion des B2BCustomers

				if (!string.IsNullOrEmpty(transactionToCancel.B2BCustomerId))
				{
					B2BCustomerView b2BCustomer = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, transactionToCancel.B2BCustomerId);

					validationView = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, b2BCustomer);

					HelperClass.ShowValidationViewMessage(this, validationView);
					
					if (validationView == null || validationView.Value)
					{
						SetCurrent(b2BCustomer, _currentContext, true);
					}
				}
				else
				{
					SetCurrent((B2BCustomerView)null, _currentContext, true);
				}

				if (validationView == null || validationView.Value)
				{
					// Gestion de l'annulation

					ProductOperationView[] cancelledOperations = ShiftServiceManager.MyInstance.CancelTransaction(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, transactionToCancel, cancellationMode);

					// The current transaction is cleared right after the service cancels, before
					// any additional data is asked for the cancelled operations.
					_showTransactionEnd = false;

					ClearTransaction();

					if (cancelledOperations != null && cancelledOperations.Length > 0)
					{
						HandleAdditionalDataForCancellation(cancelledOperations, out cancellationWasCancelled);

						if (cancellationWasCancelled)
						{
							validationView = new ValidationView(false);
						}
					}
				}
			}

			// On any failure, the preferred B2B customer is put back into the context, undoing the
			// customer switch above.
			if (validationView != null && !validationView.Value)
			{
				UpdateContextWithPreferredData(CashDeskWindowManager.PreferredDataEnum.B2BCustomer);
			}

			// From here on validationView holds the EndPersistence result, so the EndTransaction
			// check below depends on the end of persistence, not on the cancellation step.
			validationView = TransactionServiceManager.MyInstance.EndPersistence(validationView == null || validationView.Value);

			HelperClass.ShowValidationViewMessage(this, validationView);

			IssuingManager.EnableIssuingFollowUp(true, this);

			if (validationView == null || validationView.Value)
			{
				// Only cancellations that also cover payments end the transaction.
				if (cancellationMode == TransactionCancellationModeEnum.CancelProductAndPayment || cancellationMode == TransactionCancellationModeEnum.CancelProductAndPaymentWithNegativeSales)
				{
					EndTransaction();
				}
			}

			// The customer info, the operation list and the action pad are refreshed on every path
			// that reaches this point, whether or not the cancellation succeeded.
			OnPropertyChanged(new PropertyChangedEventArgs("B2BCustomerInfo"));

			UpdateOperationsToShowWithTransactionData();

			UpdateActionPad();

			Cursor = previousCursor;
		}

		#endregion

		#region CanExitApplicationNow

		/// <summary>
		/// Exit is allowed only once issuing is done and the logout service accepts; a null
		/// validation counts as accepted. While issuing is still running the service is not called
		/// at all.
		/// </summary>
		private bool CanExitApplicationNow()
		{
			bool result = false;

			bool isIssuingDone = IssuingManager.IsIssuingDone();

			if (isIssuingDone)
			{
				ValidationView validationView = LogoutServiceManager.MyInstance.ValidateLogout(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);

				result = validationView == null || validationView.Value;
			}

			return result;
		}

		#endregion

		#endregion

		#endregion
	}
}
