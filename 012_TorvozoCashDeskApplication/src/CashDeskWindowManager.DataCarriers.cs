/*
 * Handles the cash desk's data-carrier flows. It reads a carrier at the desk and applies it to the
 * current sale, shows the data-carrier view window, and recycles carriers either in one series
 * call or one carrier at a time. It also remembers the last id picked for each kind of selection,
 * opens additional-data windows and ends a transaction. ReadAndSelectDataCarrier resolves an
 * optional B2C customer from the card, then wraps the transaction and product-operation updates in
 * a BeginPersistence/EndPersistence pair. DoRecycleDataCarriers and DoRecyclingAsync share a group
 * of instance fields as a state machine: the worker runs under a waiting form and stops whenever
 * the user must see or answer something, and the UI loop then reruns it, skipping any step whose
 * result field is already set.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using Torvozo.Internationalization;
using Torvozo.Services;
using LoginView = Torvozo.Services.LoginView;
using Torvozo.PresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CRMApplication;
using Torvozo.Application;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskApplication
{
	internal partial class CashDeskWindowManager :
		Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
	{
        /// <summary>
        /// Reads a carrier from the desk medium and ties it to the current sale. When
        /// showB2CCustomerFromDataCarrier is true, the customer linked to the card is opened for
        /// editing before it is loaded. Each service step's validation is shown to the user. Later
        /// persistence steps run only while the previous validation is null or true.
        /// </summary>
        private void ReadAndSelectDataCarrier(bool showB2CCustomerFromDataCarrier)
		{
			// The caller's cursor is saved here and put back both on the early exit and at the
			// end.
			Cursor previousCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

			bool alreadyNotified = false;
			// alreadyNotified reports whether the read already showed its own message, so the
			// invalid-carrier message below is not shown a second time.
			DataCarrierView dataCarrier = DataCarrierHelperClass.ReadDataCarrier(this, DataCarrierLoadingMediumEnum.Desk, _currentContext, out alreadyNotified);
			// The read is treated as failed in three cases: the helper already notified the user,
			// nothing was read, or the carrier has no id.
			if ((alreadyNotified) || (dataCarrier == null) || (string.IsNullOrEmpty(dataCarrier.Id)))
			{
				this.Cursor = Cursors.Default;
				if (!alreadyNotified)
				{
                    HelperClass.ShowValidationViewMessage(this, new ValidationView(false, FindMessage(LocalizationEnum.InvalidDataCarrier)));
				}
				this.Cursor = previousCursor;
				return;
			}

			this.Cursor = Cursors.WaitCursor;

			// servicesLogin stays null when there is no context or no login, and it is passed to
			// the CRM helpers as it is.
			LoginView servicesLogin = null;
			if ((_currentContext != null) && (_currentContext.Login != null))
				servicesLogin = _currentContext.Login.GetServicesLogin();

            // Called here with an empty string; further down it is called with the carrier id,
            // once the transaction or the product operation holds that id.
            DataCarrierServiceManager.MyInstance.TranslateDataCarrierId(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, string.Empty);

			B2CCustomerView b2CCustomer = null;
            // When selection is not allowed, b2CCustomer stays null and SetCurrent below receives
            // null.
            bool b2CCustomerSelectionAllowed = CRMApplicationHelper.IsB2CCustomerSelectionAllowed(servicesLogin);
			if (b2CCustomerSelectionAllowed)
			{
				// Maps the card id to a customer id; an empty result skips the whole customer
				// branch.
				string selectedB2CCustomerId = CRMApplicationHelper.GetB2CCustomerIdFromCardId(servicesLogin, dataCarrier.Id);
				if (!string.IsNullOrEmpty(selectedB2CCustomerId))
				{
					if (showB2CCustomerFromDataCarrier)
					if (!string.IsNullOrEmpty(selectedB2CCustomerId))
					{
						// The default cursor is shown while the property sheet is open, and the
						// wait cursor comes back afterwards; the using block disposes the window
						// manager once the event returns.
						this.Cursor = Cursors.Default;
						using (B2CCustomerPropertySheetWindowManager secondaryWindowManager = new B2CCustomerPropertySheetWindowManager(_currentContext.Login, selectedB2CCustomerId))
						{
							this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs((ISecondaryWindowManager)secondaryWindowManager, (Control)null));
						}
						this.Cursor = Cursors.WaitCursor;

						// In order to take user edition onto account (even a cancel)...
						selectedB2CCustomerId = CRMApplicationHelper.GetB2CCustomerIdFromCardId(servicesLogin, dataCarrier.Id);
					}
					if (!string.IsNullOrEmpty(selectedB2CCustomerId))
					{
						// The validation message is shown whatever its value. The customer is
						// loaded only when the validation is null or true.
						ValidationView validation = CRMApplicationHelper.ValidateCardForB2CCustomer(servicesLogin, dataCarrier.Id, selectedB2CCustomerId);
						HelperClass.ShowValidationViewMessage(this, validation);
						if ((validation == null) || (validation.Value))
							b2CCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, selectedB2CCustomerId);
					}
				}
			}
			// SetCurrent receives null whenever no customer was allowed, found or validated.
			SetCurrent(b2CCustomer);
			// Whether a missing customer triggers a warning depends on
			// WarnIfNullOnB2CCustomerSelection for this login.
			if ((b2CCustomer == null) && (CRMApplicationHelper.WarnIfNullOnB2CCustomerSelection(servicesLogin)))
			{
				ValidationView noB2CCustomer = new ValidationView(true, FindMessage(LocalizationEnum.NoB2CCustomerFound));
				HelperClass.ShowValidationViewMessage(this, noB2CCustomer);
			}

			// All updates from the carrier sit between BeginPersistence and EndPersistence. For
			// example, if UpdateTransactionFromDataCarrier returns false, the product-operation
			// step is skipped and EndPersistence receives false.
			ValidationView persistenceValidation = TransactionServiceManager.MyInstance.BeginPersistence(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
			HelperClass.ShowValidationViewMessage(this, persistenceValidation);

			if ((persistenceValidation == null) || (persistenceValidation.Value))
			{
				// Replaces persistenceValidation, so this result is what gates the
				// product-operation step below.
				persistenceValidation = DataCarrierServiceManager.MyInstance.UpdateTransactionFromDataCarrier(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, dataCarrier);
				HelperClass.ShowValidationViewMessage(this, persistenceValidation);

				// Raised after the transaction update so that listeners of TransactionImage see
				// the carrier's effect.
				OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs("TransactionImage"));
				// The id is translated again only when the transaction now holds this carrier's
				// id.
				if ((!string.IsNullOrEmpty(_currentContext.Transaction.DataCarrierId)) && (_currentContext.Transaction.DataCarrierId == dataCarrier.Id))
				{
                    DataCarrierServiceManager.MyInstance.TranslateDataCarrierId(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _currentContext.Transaction.DataCarrierId);
				}
			}

			if ((persistenceValidation == null) || (persistenceValidation.Value))
			{
				// Same pattern as for the transaction: the result gates EndPersistence, and the id
				// is translated only if the product operation took this carrier.
				persistenceValidation = DataCarrierServiceManager.MyInstance.UpdateProductOperationFromDataCarrier(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, dataCarrier);
				HelperClass.ShowValidationViewMessage(this, persistenceValidation);
				if ((!string.IsNullOrEmpty(_currentContext.ProductOperation.DataCarrierId)) && (_currentContext.ProductOperation.DataCarrierId == dataCarrier.Id))
				{
					DataCarrierServiceManager.MyInstance.TranslateDataCarrierId(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _currentContext.ProductOperation.DataCarrierId);
				}
			}

			// A null or true last validation commits; a false one passes false.
			ValidationView endValidation = TransactionServiceManager.MyInstance.EndPersistence(((persistenceValidation == null) || (persistenceValidation.Value)));
			HelperClass.ShowValidationViewMessage(this, endValidation);

			// The list of operations to show is refreshed only if the transaction or the product
			// operation now carries this carrier's id.
			if ((_currentContext.Transaction.DataCarrierId == dataCarrier.Id) || (_currentContext.ProductOperation.DataCarrierId == dataCarrier.Id))
				UpdateOperationsToShowWithTransactionData();

            // Product operations are fetched after EndPersistence whatever the persistence outcome
            // was.
            ProductOperationView[] productOperations = DataCarrierServiceManager.MyInstance.GetProductOperationsFromDataCarrier(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, dataCarrier);
            if ((productOperations == null) || (productOperations.Length == 0))
            {
                if (DataCarrierServiceManager.MyInstance.WarnIfNullProductOperationsOnDataCarrierSelection(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, dataCarrier))
                {
                    ValidationView noProductOperations = new ValidationView(true, FindMessage(LocalizationEnum.NoProductOperationsFound));
                    HelperClass.ShowValidationViewMessage(this, noProductOperations);
                }
            }
            else
            {
                // When AddProductOperations returns false, the context is updated with the
                // data-carrier-mode preferred data.
                if ((productOperations != null) && (productOperations.Length > 0))
                    if (!AddProductOperations(productOperations, true))
					{
						UpdateContextWithPreferredData(PreferredDataEnum.DataCarrierMode);
					}
			}

			this.Cursor = previousCursor;
		}

        /// <summary>
        /// Opens the data-carrier view for the given medium, then ejects the carrier before looking
        /// at the dialog result. The carrier is therefore ejected even when the window was
        /// cancelled. Operations chosen in the window are added only on OK, and only when at least
        /// one exists.
        /// </summary>
        private void ShowDataCarrierView(DataCarrierLoadingMediumEnum medium)
		{
			Cursor previousCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;

            using (DataCarrierViewWindowManager secondaryWindowManager = new DataCarrierViewWindowManager(_currentContext))
			{
				// The normal cursor is shown while the window is up.
				this.Cursor = Cursors.Default;
				OnDataCarrierViewWindowRequired(new DataCarrierViewWindowEventArgs(secondaryWindowManager, this, medium));

				this.Cursor = Cursors.WaitCursor;

				// Raised after the window closes, whatever the dialog result.
				OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs("TransactionImage"));

				// If ejection returns false, the method leaves here: the using block still
				// disposes the manager, but the garbage collection calls below are skipped.
				ValidationView validation = DataCarrierServiceManager.MyInstance.EjectDataCarrier();
				HelperClass.ShowValidationViewMessage(this, validation);
				if ((validation != null) && (!validation.Value))
				{
					this.Cursor = previousCursor;
					return;
				}

				if ((secondaryWindowManager.DialogResult == DialogResult.OK) && ((secondaryWindowManager.OperationsToAdd != null) && (secondaryWindowManager.OperationsToAdd.Length > 0)))
				{
					AddProductOperations(secondaryWindowManager.OperationsToAdd, true);
				}
			}

			// Forces a full collection after the window manager is disposed. The second Collect
			// reclaims objects whose finalizers ran during WaitForPendingFinalizers.
			GC.Collect();
			GC.WaitForPendingFinalizers();
			GC.Collect();

			this.Cursor = previousCursor;
		}

		/// <summary>
		/// Starts a new transaction through MakeNewTransaction before the B2B customer is modified.
		/// </summary>
		internal void UpdateSaleBeforeB2BCustomerModification()
		{
			MakeNewTransaction();
		}

		/// <summary>
		/// Maps a selection action to the name of the view type it selects, so that its Query,
		/// Search, Scan, Confirm or Automatic variants share one remembered id. For example,
		/// ScanSelectProduct and QuerySelectProduct both give "ProductView". A null action or an
		/// unlisted action gives an empty string, which both callers treat as "do not remember".
		/// </summary>
		private string GetKey(ActionInfoView actionInfoView)
		{
			if (actionInfoView == null)
				return string.Empty;
			switch (actionInfoView.Action)
			{
				case ActionPadActionEnum.QuerySelectB2CCustomer:
				case ActionPadActionEnum.SearchSelectB2CCustomer:
				case ActionPadActionEnum.ScanSelectB2CCustomer:
				case ActionPadActionEnum.ConfirmB2CCustomerSelection:
					return typeof(B2CCustomerView).Name;
				case ActionPadActionEnum.QuerySelectB2BCustomer:
				case ActionPadActionEnum.SearchSelectB2BCustomer:
				case ActionPadActionEnum.ScanSelectB2BCustomer:
				case ActionPadActionEnum.ConfirmB2BCustomerSelection:
					return typeof(B2BCustomerView).Name;
				case ActionPadActionEnum.QuerySelectCatalog:
				case ActionPadActionEnum.SearchSelectCatalog:
				case ActionPadActionEnum.ScanSelectCatalog:
				case ActionPadActionEnum.AutomaticSelectCatalog:
					return typeof(CatalogView).Name;
				case ActionPadActionEnum.QuerySelectPriceCategory:
				case ActionPadActionEnum.SearchSelectPriceCategory:
				case ActionPadActionEnum.ScanSelectPriceCategory:
				case ActionPadActionEnum.AutomaticSelectPriceCategory:
					return typeof(PriceCategoryView).Name;
				case ActionPadActionEnum.QuerySelectProductCategory:
				case ActionPadActionEnum.SearchSelectProductCategory:
				case ActionPadActionEnum.ScanSelectProductCategory:
				case ActionPadActionEnum.AutomaticSelectProductCategory:
					return typeof(ProductCategoryView).Name;
				case ActionPadActionEnum.QuerySelectConsumerCategory:
				case ActionPadActionEnum.SearchSelectConsumerCategory:
				case ActionPadActionEnum.ScanSelectConsumerCategory:
				case ActionPadActionEnum.AutomaticSelectConsumerCategory:
					return typeof(ConsumerCategoryView).Name;
				case ActionPadActionEnum.QuerySelectValidityCategory:
				case ActionPadActionEnum.SearchSelectValidityCategory:
				case ActionPadActionEnum.ScanSelectValidityCategory:
				case ActionPadActionEnum.AutomaticSelectValidityCategory:
					return typeof(ValidityCategoryView).Name;
				case ActionPadActionEnum.QuerySelectProduct:
				case ActionPadActionEnum.SearchSelectProduct:
				case ActionPadActionEnum.ScanSelectProduct:
				case ActionPadActionEnum.AutomaticSelectProduct:
					return typeof(ProductView).Name;
				case ActionPadActionEnum.QuerySelectOpenOrder:
				case ActionPadActionEnum.ScanSelectOpenOrder:
					return typeof(OrderView).Name;
				default:
					return string.Empty;
			}
		}

		/// <summary>
		/// Remembers the id under the action's key, replacing any earlier id for that key. A null
		/// action, an empty id or an unmapped action is ignored.
		/// </summary>
		private void SetLastSelectedId(ActionInfoView actionInfoView, string id)
		{
			if ((actionInfoView == null) || (string.IsNullOrEmpty(id)))
				return;
			string key = this.GetKey(actionInfoView);
			if (string.IsNullOrEmpty(key))
				return;
			_lastSelectedValuesInList[key] = id;
		}

		/// <summary>
		/// Returns an empty string when the action is null or unmapped, or when no id has been
		/// stored for its key.
		/// </summary>
		private string GetLastSelectedId(ActionInfoView actionInfoView)
		{
			if (actionInfoView == null)
				return string.Empty;
			string key = this.GetKey(actionInfoView);
			if ((string.IsNullOrEmpty(key)) || (!_lastSelectedValuesInList.ContainsKey(key)))
				return string.Empty;
			return _lastSelectedValuesInList[key];
		}

        /// <summary>
        /// Outside payment, the window is bracketed by Start and StopProductAttributesEdition over
        /// all attributes, and a false start validation stops the method before the window opens.
        /// For payment, the window is shown with no edition calls.
        /// </summary>
        internal void ShowAdditionalDataWindowManager(IAdditionalDataWindowManager additionalDataWindowManager, bool usedForPayment)
		{
			if (!usedForPayment)
			{
				ValidationView validation = ProductAdditionalDataServiceManager.MyInstance.StartProductAttributesEdition(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, AttributeEditionModeEnum.AllAttributes);
				HelperClass.ShowValidationViewMessage(this, validation);
				if ((validation != null) && (!validation.Value))
					return;
			}
			this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(additionalDataWindowManager, null));
			if (!usedForPayment)
			{
				ValidationView validation = ProductAdditionalDataServiceManager.MyInstance.StopProductAttributesEdition(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, AttributeEditionModeEnum.AllAttributes);
                HelperClass.ShowValidationViewMessage(this, validation);
			}
		}

		/// <summary>
		/// Recycles the whole series with one RecycleDataCarriers call. The medium starts as the
		/// list's default. The user picks a medium only when the list has more than one entry, and
		/// cancelling the picker returns without recycling.
		/// </summary>
		private void DoRecycleInSeries()
		{
			ListAttributeTypeView recyclingMedia = DataCarrierServiceManager.MyInstance.GetRecyclingMedia(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
			if ((recyclingMedia == null) || (recyclingMedia.List == null) || (recyclingMedia.List.Length == 0))
				return;
			AttributeView recyclingMedium = new AttributeView();
			recyclingMedium.AttributeTypeId = recyclingMedia.Id;
			recyclingMedium.Value = recyclingMedia.DefaultValue;
			if (recyclingMedia.List.Length > 1)
			{
				using (IListDataControlManager dataControlManager = HelperClass.GetListAttributeTypeViewControlManager(recyclingMedia))
				using (ControlListData controlListData = new ControlListData(dataControlManager))
				{
					SecondaryWindowManager secondaryWindowManager = new SecondaryWindowManager();
					secondaryWindowManager.TitleIcon = MediumTypeDisplay.MyInstanceForRecycling.Icon;
					secondaryWindowManager.DefinitionImage = MediumTypeDisplay.MyInstanceForRecycling.Image;
					secondaryWindowManager.DefinitionText = MediumTypeDisplay.MyInstanceForRecycling.GlossaryDefinition;
					secondaryWindowManager.TitleText = MediumTypeDisplay.MyInstanceForRecycling.PluralText;
					secondaryWindowManager.Size = PresentationLayerHelper.cSecondaryWindowBigSize;
					SecondaryWindowEventArgs secondaryWindowEventArgs = new SecondaryWindowEventArgs(secondaryWindowManager, controlListData);
					this.OnSecondaryWindowRequired(secondaryWindowEventArgs);
					if (secondaryWindowManager.DialogResult != DialogResult.OK)
						return;
					// The chosen ListItem is copied into a ListItemView with its id and name. No
					// selection leaves the value null, which the fallback below replaces.
					ListItem listItem = (ListItem)dataControlManager.Value;
					ListItemView medium = null;
					if (listItem != null)
					{
						medium = new ListItemView(listItem.Id, listItem.Name);
					}
					recyclingMedium.Value = medium;
				}
			}
			// A null choice or null default falls back to the first medium. For example, a
			// one-entry list with no default uses List[0].
			if ((recyclingMedium.Value == null) && (recyclingMedia.List.Length > 0))
				recyclingMedium.Value = recyclingMedia.List[0];

			this.Cursor = Cursors.WaitCursor;
			ValidationView recycleSeries = DataCarrierServiceManager.MyInstance.RecycleDataCarriers(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, recyclingMedium);
			// Set to Default afterwards rather than back to the cursor that was in place before.
			this.Cursor = Cursors.Default;
			// The result is shown only when it has a message, so a result without a message shows
			// nothing.
			if ((recycleSeries != null) && (!string.IsNullOrEmpty(recycleSeries.Message)))
			{
				HelperClass.ShowValidationViewMessage(this, recycleSeries);
			}
		}

		/// <summary>
		/// Picks the recycling medium the same way as DoRecycleInSeries, but stores it in
		/// _recyclingMedium for the worker. It then drives DoRecyclingAsync carrier by carrier
		/// under a waiting form and ends with a recycled/total summary.
		/// </summary>
		private void DoRecycleDataCarriers()
		{
			ListAttributeTypeView recyclingMedia = DataCarrierServiceManager.MyInstance.GetRecyclingMedia(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
			if ((recyclingMedia == null) || (recyclingMedia.List == null) || (recyclingMedia.List.Length == 0))
				return;
			_recyclingMedium = new AttributeView();
			_recyclingMedium.AttributeTypeId = recyclingMedia.Id;
			_recyclingMedium.Value = recyclingMedia.DefaultValue;
			if (recyclingMedia.List.Length > 1)
			{
				using (IListDataControlManager dataControlManager = HelperClass.GetListAttributeTypeViewControlManager(recyclingMedia))
				using (ControlListData controlListData = new ControlListData(dataControlManager))
				{
					SecondaryWindowManager secondaryWindowManager = new SecondaryWindowManager();
					secondaryWindowManager.TitleIcon = MediumTypeDisplay.MyInstanceForRecycling.Icon;
					secondaryWindowManager.DefinitionImage = MediumTypeDisplay.MyInstanceForRecycling.Image;
					secondaryWindowManager.DefinitionText = MediumTypeDisplay.MyInstanceForRecycling.GlossaryDefinition;
					secondaryWindowManager.TitleText = MediumTypeDisplay.MyInstanceForRecycling.PluralText;
					secondaryWindowManager.Size = PresentationLayerHelper.cSecondaryWindowBigSize;
					SecondaryWindowEventArgs secondaryWindowEventArgs = new SecondaryWindowEventArgs(secondaryWindowManager, controlListData);
					this.OnSecondaryWindowRequired(secondaryWindowEventArgs);
					if (secondaryWindowManager.DialogResult != DialogResult.OK)
						return;
					ListItem listItem = (ListItem)dataControlManager.Value;
					ListItemView medium = null;
					if (listItem != null)
					{
						medium = new ListItemView(listItem.Id, listItem.Name);
					}
					_recyclingMedium.Value = medium;
				}
			}
			if ((_recyclingMedium.Value == null) && (recyclingMedia.List.Length > 0))
				_recyclingMedium.Value = recyclingMedia.List[0];

			AbortableTask task = new AbortableTask();
			task.WaitingFormMessage = FindMessage(LocalizationEnum.RecyclingWaitingMessage);

			// Clears every piece of shared worker state before the first run. DoRecyclingAsync
			// reads these fields to know which steps for the current carrier are already done.
			_toRecycleDataCarrier = null;
			_validateRecycleDataCarrierResult = null;
			_validateRecycleDataCarrierAnswer = StandardMessageBoxButtons.None;
			_recycleDataCarrierResult = null;
			_toRecycleDataCarrierEjectionNeeded = true;
			_ejectRecycledDataCarrierResult = null;
			_recycledDataCarriersNumber = 0;
			_totalDataCarriersNumber = 0;
			// Each pass runs the worker until it finishes or stops for the UI. The loop ends once
			// the worker leaves no pending carrier.
			do
			{
				WaitingFormEventArgs args = new WaitingFormEventArgs(task, new AbortableTask.Worker(DoRecyclingAsync));
				OnWaitingFormRequired(args);
				// When the user cancels, an eject is attempted with any exception ignored. The
				// loop is left, but the summary is still shown.
				if (args.CancelledByUser)
				{
					try
					{
						DataCarrierServiceManager.MyInstance.EjectDataCarrier();
					}
					catch
					{
					}
					break;
				}

				// A validation result with no recycle result means the worker stopped at
				// validation. continue jumps to the while test. A spoilt carrier is warned about
				// and ejected, and clearing _toRecycleDataCarrier then ends the loop. An
				// already-recycled carrier keeps the loop going with the user's answer stored.
				if ((_validateRecycleDataCarrierResult != null) && (_recycleDataCarrierResult == null))
				{
					switch (_validateRecycleDataCarrierResult.Value)
					{
						case RecycleDataCarrierValidationValueEnum.DataCarrierAlreadyRecycled:
							_validateRecycleDataCarrierAnswer = HelperClass.ShowQuestionMessageBox(this, _validateRecycleDataCarrierResult.Message);
							break;

						case RecycleDataCarrierValidationValueEnum.SpoiltDataCarrier:
							HelperClass.ShowWarningMessageBox(this, _validateRecycleDataCarrierResult.Message);
							DataCarrierServiceManager.MyInstance.EjectDataCarrier();
							_toRecycleDataCarrier = null;
							break;
					}
					continue;
				}

				// Shows a recycle result that was not followed by an eject attempt, for example a
				// failed recycle. Otherwise it shows the eject result, if there is one.
				if ((_recycleDataCarrierResult != null) && (_ejectRecycledDataCarrierResult == null))
					HelperClass.ShowValidationViewMessage(this, _recycleDataCarrierResult);
				else if (_ejectRecycledDataCarrierResult != null)
					HelperClass.ShowValidationViewMessage(this, _ejectRecycledDataCarrierResult);
			} while (_toRecycleDataCarrier != null);
			// Builds the summary, for example 3 recycled out of 4 carriers seen gives the
			// localized label, a colon, and "3/4.".
			string theMessage = FindMessage(LocalizationEnum.RecycledDataCarriers) + LocalizedText.Colon + ' ';
			theMessage += _recycledDataCarriersNumber.ToString() + '/' + _totalDataCarriersNumber.ToString() + '.';
			HelperClass.ShowInformationMessageBox(this, theMessage);
		}

		/// <summary>
		/// Background worker for DoRecycleDataCarriers. It resumes from the shared fields and
		/// returns early whenever the UI must act: a spoilt carrier, an unanswered already-recycled
		/// question, a failed recycle or a failed eject.
		/// </summary>
		private void DoRecyclingAsync()
		{
			try
			{
				// A new run is started only when no carrier is pending; on a rerun, the current
				// carrier continues.
				if (_toRecycleDataCarrier == null)
				{
					_toRecycleDataCarrier = DataCarrierServiceManager.MyInstance.StartRecycleDataCarrier(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _recyclingMedium);
				}
                do
                {
                    // Each carrier is validated once; the result is kept across reruns until the
                    // carrier is done.
                    if (_validateRecycleDataCarrierResult == null)
                    {
                        _validateRecycleDataCarrierResult = DataCarrierServiceManager.MyInstance.ValidateRecycleDataCarrier(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _toRecycleDataCarrier);
                    }

                    if ((_validateRecycleDataCarrierResult != null) && (_validateRecycleDataCarrierResult.Value == RecycleDataCarrierValidationValueEnum.SpoiltDataCarrier))
                        return;

                    // Returns so that the UI loop can ask the question. Any answer other than None
                    // lets the next run move past this point.
                    if ((_validateRecycleDataCarrierResult != null) && (_validateRecycleDataCarrierResult.Value == RecycleDataCarrierValidationValueEnum.DataCarrierAlreadyRecycled) && (_validateRecycleDataCarrierAnswer == StandardMessageBoxButtons.None))
                        return;

                    // Recycles when the carrier is not already recycled, or when the user answered
                    // Yes. A set _recycleDataCarrierResult prevents a second recycle on rerun.
                    if ((_validateRecycleDataCarrierResult != null) && ((_validateRecycleDataCarrierResult.Value != RecycleDataCarrierValidationValueEnum.DataCarrierAlreadyRecycled) || ((int)_validateRecycleDataCarrierAnswer == (int)StandardMessageBoxButtons.Yes)))
                    {
                        if (_recycleDataCarrierResult == null)
                        {
                            // Both counters go up before the call, and the recycled count goes
                            // back down on a false result. For example, two successes and one
                            // failure give 2/3. Clearing the ejection flag means a carrier passed
                            // to RecycleDataCarrier is not ejected by this worker.
                            _toRecycleDataCarrierEjectionNeeded = false;
                            _totalDataCarriersNumber++;
                            _recycledDataCarriersNumber++;
                            _recycleDataCarrierResult = DataCarrierServiceManager.MyInstance.RecycleDataCarrier(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _toRecycleDataCarrier);
                            if ((_recycleDataCarrierResult != null) && (!_recycleDataCarrierResult.Value))
                            {
                                _recycledDataCarriersNumber--;
                                return;
                            }
                        }
                    }

                    // A Cancel answer counts the carrier in the total but not among the recycled
                    // ones.
                    if ((_validateRecycleDataCarrierResult != null) && (_validateRecycleDataCarrierResult.Value == RecycleDataCarrierValidationValueEnum.DataCarrierAlreadyRecycled) && ((int)_validateRecycleDataCarrierAnswer == (int)StandardMessageBoxButtons.Cancel))
                    {
                        _totalDataCarriersNumber++;
                    }

                    // Ejects once per carrier. A false result returns to the UI, and on rerun the
                    // stored result stops a second eject attempt.
                    if (_toRecycleDataCarrierEjectionNeeded)
                    {
                        if (_ejectRecycledDataCarrierResult == null)
                        {
                            _ejectRecycledDataCarrierResult = DataCarrierServiceManager.MyInstance.EjectDataCarrier();
                            if ((_ejectRecycledDataCarrierResult != null) && (!_ejectRecycledDataCarrierResult.Value))
                                return;
                        }
                    }

                    // Moves to the next carrier and resets all per-carrier state. A null carrier
                    // ends both this loop and the UI loop.
                    _toRecycleDataCarrier = DataCarrierServiceManager.MyInstance.ContinueRecycleDataCarrier(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                    _validateRecycleDataCarrierResult = null;
                    _validateRecycleDataCarrierAnswer = StandardMessageBoxButtons.None;
                    _recycleDataCarrierResult = null;
                    _toRecycleDataCarrierEjectionNeeded = true;
                    _ejectRecycledDataCarrierResult = null;
                }
                while (_toRecycleDataCarrier != null);
			}
			catch (ThreadAbortException)
			{
				// On thread abort, the pending carrier is cleared so that the UI loop's while test
				// ends. The runtime rethrows the abort after this block.
				_toRecycleDataCarrier = null;
			}
		}

        /// <summary>
        /// Marks the transaction end for display and keeps it as the last transaction. It then
        /// fetches its invoice reports and clears the on-demand invoice flag. In Service login
        /// mode, a new transaction is made at once, with no ticket issuing or invoicing. Otherwise,
        /// ticket issuing starts, an automatic invoice is made when CheckAutomaticInvoice allows
        /// it, and the shift turnover display is refreshed if enabled.
        /// </summary>
        private void EndTransaction()
        {
			_showTransactionEnd = true;
            // Captured before MakeNewTransaction can replace the current transaction.
            _lastTransaction = _currentContext.Transaction;
			UpdateOperationsToShowWithTransactionData();
            _invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsForEndTransaction(_currentContext.Login, _currentContext.Shift, _lastTransaction);
            _invoiceOnDemand = false;
            if (_currentContext.Login.LoginMode == LoginModeEnum.Service)
            {
				MakeNewTransaction();
                return;
            }

            // Issuing starts before the automatic invoice check; _waitIssuingDoneNewTransaction is
            // set right after the call.
            IssuingManager.StartTransactionTicketsIssuing(_currentContext, false);
            _waitIssuingDoneNewTransaction = true;

			if (this.CheckAutomaticInvoice(false))
				DoInvoiceOfTransaction(_currentContext.Transaction);

            if (_displayShiftTurnover)
                OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs("InformationDataTopRight"));
        }
    }
}
