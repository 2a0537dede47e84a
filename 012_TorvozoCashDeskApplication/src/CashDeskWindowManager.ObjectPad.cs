/*
 * Lets the cash desk operator pick items in object-pad selection windows and then starts or ends
 * order capture on the current transaction. ShowObjectPadWindow builds a pad from the requested
 * action, limiting it to ids fetched from the services for the current context. It raises
 * OnSecondaryWindowRequired and then reads the pad's DialogResult. An OK result is turned into a
 * follow-up load action for DoAction. SetCurrent attaches an order and its customers to the
 * transaction, or detaches the captured order, and wraps the order/shift update between
 * BeginPersistence and EndPersistence. Both methods read and update shared manager state such as
 * _currentContext, _showTransactionEnd, _invoiceReports and _capturingOrder.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using TorvoZo.Resources;
using TorvoZo.Resources.CashDeskServices;
using TorvoZo.Windows.Forms;
using Torvozo.Application;
using Torvozo.CashDeskServices;
using Torvozo.CRMApplication;
using Torvozo.Helpers;
using Torvozo.Internationalization;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using LoginView = Torvozo.Services.LoginView;

namespace Torvozo.CashDeskApplication
{
    // BaseManager für CashDesk
    internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
    {
        #region show secondary window

        /// <summary>
        /// Returns true only when a pad was built and closed with DialogResult.OK; in that case
        /// DoAction runs with the mapped load action. Returns false for unknown or reservation
        /// actions, and for any case that leaves object_pad null.
        /// </summary>
        private bool ShowObjectPadWindow(ActionInfoView actionInfo)
        {
            // With no context there is no login to build a pad from, so the method returns before
            // the wait cursor is set.
            if (_currentContext == null)
            {
                return false;
            }
            // The wait cursor stays on while the service calls and the pad run, and is reset to
            // Default once near the end of the method.
            this.Cursor = Cursors.WaitCursor;
            ActionPadActionEnum action = actionInfo.Action;
            bool ok = false;
            // Any case that leaves this null skips the window and the follow-up action entirely,
            // so the method returns false.
            IObjectPadWindowManager object_pad = null;
            switch (action)
            {
                case ActionPadActionEnum.OperationObjectPadB2BCustomer:
                    string[] ids = null;
                    // Only customers the service allows for the current login, shift, transaction
                    // and product operation are offered.
                    B2BCustomerView[] b2bCustomerViews = B2BCustomerServiceManager.MyInstance.GetB2BCustomers(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                    if (b2bCustomerViews != null && b2bCustomerViews.Length > 0)
                    {
                        var idList = new List<string>();
                        // ReferenceIds narrows the list to those customers it names, in the order
                        // the service returned them. For example, views A, B, C with ReferenceIds
                        // {C, A} give {A, C}; an id named twice in ReferenceIds is added twice.
                        if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0)
                        {
                            foreach (var b2bCustomerView in b2bCustomerViews)
                            {
                                foreach (var id in actionInfo.ReferenceIds)
                                {
                                    if (id == b2bCustomerView.Id)
                                    {
                                        idList.Add(b2bCustomerView.Id);
                                    }
                                }
                            }
                        }
                        else
                        {
                            foreach (var b2bCustomerView in b2bCustomerViews)
                            {
                                idList.Add(b2bCustomerView.Id);
                            }
                        }
                        // ids stays null when the service returned null or an empty array, and the
                        // pad is still built with that null.
                        ids = idList.ToArray();
                    }
                    object_pad = new Torvozo.ConfiguratorApplication.LimitedB2BCustomerObjectPadWindowManager(_currentContext.Login.GetServicesLogin(), ids);
                    break;
                case ActionPadActionEnum.OperationObjectPadB2CCustomer:
                    object_pad = new B2CCustomerObjectPadWindowManager((LoginView)_currentContext.Login.GetServicesLogin(), true);
                    break;
                case ActionPadActionEnum.OperationObjectPadB2CFamily:
                    // A family pad is built only if the current product operation has a B2C
                    // customer whose FamilyId is non-empty; otherwise no window opens.
                    if (_currentContext.ProductOperation != null
                        && !String.IsNullOrEmpty(_currentContext.ProductOperation.B2CCustomerId))
                    {
                        var member = Torvozo.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, _currentContext.ProductOperation.B2CCustomerId);
                        if (member != null && !String.IsNullOrEmpty(member.FamilyId))
                        {
                            object_pad = new B2CFamilyMembersObjectPadWindowManager((LoginView)_currentContext.Login.GetServicesLogin(), member.FamilyId);
                        }
                    }
                    break;
                case ActionPadActionEnum.OperationObjectPadCatalogProduct:
                    string[] cIds = null;
                    // Unlike the customer and price category cases, catalogs ignore ReferenceIds
                    // and only skip null entries.
                    CatalogView[] catalogs = ProductOperationServiceManager.MyInstance.GetCatalogs(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                    if (catalogs != null && catalogs.Length > 0)
                    {
                        var idList = new List<string>();
                        foreach (var catalog in catalogs)
                        {
                            if (catalog != null)
                            {
                                idList.Add(catalog.Id);
                            }
                        }
                        cIds = idList.ToArray();
                    }
                    object_pad = new Torvozo.ConfiguratorApplication.LimitedCatalogObjectPadWindowManager(_currentContext.Login.GetServicesLogin(), cIds);
                    break;
                case ActionPadActionEnum.OperationObjectPadPriceCategory:
                    string[] pIds = null;
                    PriceCategoryView[] priceCategories = ProductOperationServiceManager.MyInstance.GetPriceCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                    if (priceCategories != null && priceCategories.Length > 0)
                    {
                        var idList = new List<string>();
                        // Disabled or null price categories are dropped in both branches, so a
                        // referenced but disabled category never shows up.
                        if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0)
                        {
                            foreach (var priceCategory in priceCategories)
                            {
                                foreach (var id in actionInfo.ReferenceIds)
                                {
                                    if (priceCategory != null && priceCategory.Enabled && id == priceCategory.Id)
                                    {
                                        idList.Add(priceCategory.Id);
                                    }
                                }
                            }
                        }
                        else
                        {
                            foreach (var priceCategory in priceCategories)
                            {
                                if (priceCategory != null && priceCategory.Enabled)
                                {
                                    idList.Add(priceCategory.Id);
                                }
                            }
                        }
                        pIds = idList.ToArray();
                    }
                    object_pad = new Torvozo.ConfiguratorApplication.LimitedPriceCategoryObjectPadWindowManager(_currentContext.Login.GetServicesLogin(), pIds);
                    break;
                // These three actions build no pad here, so no window opens and the method returns
                // false.
                case ActionPadActionEnum.OperationObjectPadResourceReservation1:
                case ActionPadActionEnum.OperationObjectPadResourceReservation2:
                case ActionPadActionEnum.OperationObjectPadResourceReservation3:
                    object_pad = null;
                    break;
                case ActionPadActionEnum.OperationObjectPadProduct:
                    string[] productIds = null;
                    // Same filtering as the B2B customer case: ReferenceIds keeps only matching
                    // products, and an empty ReferenceIds keeps them all.
                    ProductView[] productViews = ProductOperationServiceManager.MyInstance.GetProducts(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                    if (productViews != null && productViews.Length > 0)
                    {
                        var idList = new List<string>();
                        if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0)
                        {
                            foreach (var productView in productViews)
                            {
                                foreach (var id in actionInfo.ReferenceIds)
                                {
                                    if (id == productView.Id)
                                    {
                                        idList.Add(productView.Id);
                                    }
                                }
                            }
                        }
                        else
                        {
                            foreach (var productView in productViews)
                            {
                                idList.Add(productView.Id);
                            }
                        }
                        productIds = idList.ToArray();
                    }
                    object_pad = new Torvozo.ConfiguratorApplication.LimitedProductObjectPadWindowManager(_currentContext.Login.GetServicesLogin(), productIds);
                    break;
                // All four actions share one product pad and differ only in the filter handed to
                // GetProductsFromCategories.
                case ActionPadActionEnum.OperationObjectPadProductPriceCategories:
                case ActionPadActionEnum.OperationObjectPadResourceReservations:
                case ActionPadActionEnum.OperationObjectPadServices:
                case ActionPadActionEnum.OperationObjectPadUnmeasuredPriceProducts:
                    // OperationObjectPadProductPriceCategories is not listed in the inner switch,
                    // so it keeps the None filter.
                    ProductTypeFilterEnum productTypeFilterEnum = ProductTypeFilterEnum.None;
                    switch (action)
                    {
                        case ActionPadActionEnum.OperationObjectPadResourceReservations:
                            productTypeFilterEnum = ProductTypeFilterEnum.ResourceReservations;
                            break;
                        case ActionPadActionEnum.OperationObjectPadServices:
                            productTypeFilterEnum = ProductTypeFilterEnum.Services;
                            break;
                        case ActionPadActionEnum.OperationObjectPadUnmeasuredPriceProducts:
                            productTypeFilterEnum = ProductTypeFilterEnum.UnmeasuredPriceProducts;
                            break;
                    }
                    string[] pp_productIds = null;
                    // ReferenceIds is not applied here; every returned product id is passed to the
                    // pad.
                    ProductView[] pp_productViews = ProductOperationServiceManager.MyInstance.GetProductsFromCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, productTypeFilterEnum);
                    if (pp_productViews != null && pp_productViews.Length > 0)
                    {
                        var idList = new List<string>();
                        foreach (var productView in pp_productViews)
                        {
                            idList.Add(productView.Id);
                        }
                        pp_productIds = idList.ToArray();
                    }
                    object_pad = new Torvozo.ConfiguratorApplication.LimitedProductObjectPadWindowManager(_currentContext.Login.GetServicesLogin(), pp_productIds);
                    break;
                case ActionPadActionEnum.OperationObjectPadPreference:
                    object_pad = new Torvozo.ConfiguratorApplication.PreferenceObjectPadWindowManager(_currentContext.Login.GetServicesLogin());
                    break;
                case ActionPadActionEnum.OperationObjectPadPendingOrder:
                    // A positive DeadlineBeforeProductionInMinutes becomes a TimeSpan of that many
                    // minutes, e.g. 45 gives 00:45:00. Zero, a negative value or missing
                    // preferences use the constructor without a deadline.
                    PreferencesView pendingOrderPreferences = PreferencesServiceManager.MyInstance.GetPreferences();
                    if (pendingOrderPreferences != null && pendingOrderPreferences.DeadlineBeforeProductionInMinutes > 0)
                    {
                        object_pad = new PendingOrderObjectPadWindowManager((LoginView)_currentContext.Login.GetServicesLogin(), new TimeSpan(0, pendingOrderPreferences.DeadlineBeforeProductionInMinutes, 0));
                    }
                    else
                    {
                        object_pad = new PendingOrderObjectPadWindowManager((LoginView)_currentContext.Login.GetServicesLogin());
                    }
                    break;
                case ActionPadActionEnum.OperationObjectPadProducedOrder:
                    object_pad = new ProducedOrderObjectPadWindowManager((LoginView)_currentContext.Login.GetServicesLogin());
                    break;
                case ActionPadActionEnum.OperationObjectPadOrder:
                    object_pad = new OrderObjectPadWindowManager((LoginView)_currentContext.Login.GetServicesLogin());
                    break;
                case ActionPadActionEnum.OperationObjectPadPrintOrder:
                    object_pad = new LabelsOrderObjectPadWindowManager((LoginView)_currentContext.Login.GetServicesLogin());
                    break;
                case ActionPadActionEnum.OperationObjectPadTransaction:
                    // The transaction pad gets the whole context and this manager instead of a
                    // services login, since on return its CancelProductOperations are checked
                    // against this manager's state.
                    object_pad = new TransactionObjectPadWindowManager(_currentContext, this);
                    break;
            }

            if (object_pad != null)
            {
                // DialogResult, SelectedIds and the pad-specific properties are read right after
                // this event call returns.
                OnSecondaryWindowRequired(new SecondaryWindowEventArgs(object_pad, null));
                this.Cursor = Cursors.WaitCursor;
                if (object_pad.DialogResult == DialogResult.OK)
                {
                    ok = true;
                    // Actions not remapped below (preference, produced order, print order and
                    // transaction) run DoAction with BeginAction.
                    ActionInfoView invokeActionInfo = new ActionInfoView();
                    invokeActionInfo.Action = ActionPadActionEnum.BeginAction;
                    // Set when a case has already decided ReferenceIds itself, so the generic
                    // single-selection fallback further down must not overwrite it.
                    bool addActionReferenceIds = false;
                    switch (action)
                    {
                        case ActionPadActionEnum.OperationObjectPadB2BCustomer:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadB2BCustomerView;
                            break;
                        case ActionPadActionEnum.OperationObjectPadB2CCustomer:
                        case ActionPadActionEnum.OperationObjectPadB2CFamily:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadB2CCustomerView;
                            // Cleared on every customer or family confirmation, so a card id from
                            // an earlier selection never carries over.
                            _capturedCardId = string.Empty;
                            if (object_pad is B2CCustomerObjectPadWindowManager)
                            {
                                _capturedCardId = ((B2CCustomerObjectPadWindowManager)object_pad).CapturedCardId;
                                if (!string.IsNullOrEmpty(_capturedCardId))
                                {
                                    // A captured card id wins over the list selection when it maps
                                    // to a customer. If the lookup returns null, the flag stays
                                    // false and SelectedIds is used below.
                                    string customerId = CRMApplicationHelper.GetB2CCustomerIdFromCardId((LoginView)_currentContext.Login.GetServicesLogin(), _capturedCardId);
                                    if (customerId != null)
                                    {
                                        addActionReferenceIds = true;
                                        invokeActionInfo.ReferenceIds = new string[] { customerId };
                                    }
                                }
                                // The family chosen in the pad is taken by default; the currently
                                // loaded customer's FamilyId replaces it only when _b2cCustomer is
                                // set and the pad is a family members pad.
                                String familyId = ((B2CCustomerObjectPadWindowManager)object_pad).SelectedFamilyId;
                                if (_b2cCustomer != null && (object_pad is B2CFamilyMembersObjectPadWindowManager))
                                {
                                    familyId = _b2cCustomer.FamilyId;
                                }
                                // The returned validation is shown to the user, but the follow-up
                                // action still runs whatever it says.
                                ValidationView setPreferredFamilyView = B2CCustomerServiceManager.MyInstance.SetPreferredFamily(_currentContext.Login, null, familyId);
                                HelperClass.ShowValidationViewMessage(this, setPreferredFamilyView);
                            }
                            break;
                        case ActionPadActionEnum.OperationObjectPadCatalogProduct:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadCatalogView;
                            break;
                        case ActionPadActionEnum.OperationObjectPadPriceCategory:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadPriceCategoryView;
                            break;
                        case ActionPadActionEnum.OperationObjectPadResourceReservation1:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadResourceReservation1View;
                            break;
                        case ActionPadActionEnum.OperationObjectPadResourceReservation2:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadResourceReservation2View;
                            break;
                        case ActionPadActionEnum.OperationObjectPadResourceReservation3:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadResourceReservation3View;
                            break;
                        case ActionPadActionEnum.OperationObjectPadProduct:
                        case ActionPadActionEnum.OperationObjectPadProductPriceCategories:
                        case ActionPadActionEnum.OperationObjectPadResourceReservations:
                        case ActionPadActionEnum.OperationObjectPadServices:
                        case ActionPadActionEnum.OperationObjectPadUnmeasuredPriceProducts:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadProductView;
                            break;
                        case ActionPadActionEnum.OperationObjectPadOrder:
                        case ActionPadActionEnum.OperationObjectPadPendingOrder:
                            invokeActionInfo.Action = ActionPadActionEnum.OperationLoadOrderView;
                            // _capturingOrder is cleared first, so it stays null unless the pad
                            // reports an order being captured.
                            _capturingOrder = null;
                            addActionReferenceIds = true;
                            object orderId = null;
                            if (object_pad is OrderObjectPadWindowManager)
                            {
                                orderId = ((OrderObjectPadWindowManager)object_pad).CapturingOrderId;
                            }
                            // When an order is being captured, this break leaves the switch at
                            // once. ReferenceIds is not assigned in this case, and since
                            // addActionReferenceIds is already true the fallback below is skipped
                            // too.
                            if (orderId != null)
                            {
                                string id = orderId.ToString();
                                _capturingOrder = OrderServiceManager.MyInstance.GetOrder(_currentContext.Login, id);
                                break;
                            }
                            object[] selectedIds = null;
                            if (object_pad is OrderObjectPadWindowManager)
                            {
                                // Mass-selected orders win over the plain selection; the pending
                                // order pad is not an OrderObjectPadWindowManager, so it always
                                // goes to SelectedIds.
                                selectedIds = ((OrderObjectPadWindowManager)object_pad).MassOrderIds;
                            }
                            if (selectedIds == null || selectedIds.Length == 0)
                            {
                                selectedIds = object_pad.SelectedIds;
                            }
                            if (selectedIds != null && selectedIds.Length > 0)
                            {
                                invokeActionInfo.ReferenceIds = new String[selectedIds.Length];
                                for (int i = 0; i < selectedIds.Length; i++)
                                {
                                    // Each selected id must be a string, because the explicit cast
                                    // throws InvalidCastException for any other type.
                                    invokeActionInfo.ReferenceIds[i] = (string)selectedIds[i];
                                }
                            }
                            break;
                        case ActionPadActionEnum.OperationObjectPadTransaction:
                            // Only a transaction pad that returns cancelled product operations
                            // refreshes the displayed operations and the action pad; DoAction
                            // still runs afterwards with BeginAction.
                            if (object_pad is TransactionObjectPadWindowManager && ((TransactionObjectPadWindowManager)object_pad).CancelProductOperations != null && ((TransactionObjectPadWindowManager)object_pad).CancelProductOperations.Length > 0)
                            {
                                _showTransactionEnd = false;
                                UpdateOperationsToShowWithTransactionData();
                                UpdateActionPad();
                            }
                            break;
                    }
                    // Exactly one selected id is passed on as is. Zero or several selections
                    // become a single empty string, e.g. three picked rows give {""}.
                    if (!addActionReferenceIds)
                    {
                        if (object_pad.SelectedIds != null && object_pad.SelectedIds.Length == 1)
                        {
                            invokeActionInfo.ReferenceIds = new string[] { (string)object_pad.SelectedIds[0] };
                        }
                        else
                        {
                            invokeActionInfo.ReferenceIds = new string[] { string.Empty };
                        }
                    }
                    // Runs only after the pad has been confirmed and the references built.
                    DoAction(invokeActionInfo, false);
                }
                else if (action == ActionPadActionEnum.OperationObjectPadPreference && object_pad.DialogResult == DialogResult.Cancel)
                {
                    UpdatePreferences();
                }
                // Disposal comes last because SelectedIds, CapturedCardId and the other pad
                // properties are all read above.
                object_pad.Dispose();
            }
            this.Cursor = Cursors.Default;
            return ok;
        }

        /// <summary>
        /// A non-null order attaches it and its customers to the transaction. When
        /// startOrderCapture is true the order is captured; when it is false the order is closed
        /// into the transaction and tickets are issued. A null order detaches the captured order,
        /// producing invoices and writing the shift back into the order. Returns false when
        /// validation or persistence fails. _currentContext and its Transaction must be non-null,
        /// since both are dereferenced without a check.
        /// </summary>
        private bool SetCurrent(OrderView order, bool startOrderCapture)
        {
            bool isBeginTransaction = false;
            // A null order with no OrderId on the transaction leaves nothing to end, so the method
            // returns true at once. A null order with an OrderId forces startOrderCapture off.
            if (order == null)
            {
                if (string.IsNullOrEmpty(_currentContext.Transaction.OrderId))
                {
                    return true;
                }
                startOrderCapture = false;
            }
            else
            {
                // If the transaction already carries an order, capture is forced on and the
                // persistence block below is skipped.
                if (!string.IsNullOrEmpty(_currentContext.Transaction.OrderId))
                {
                    isBeginTransaction = true;
                    startOrderCapture = true;
                }
            }

            // The cursor found on entry is restored before each return below.
            Cursor oldCursor = this.Cursor;
            this.Cursor = Cursors.WaitCursor;
            if (order != null)
            {
                Torvozo.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomerShortView(_currentContext.Login, order.B2CCustomerId);
                ShortView orderView = OrderServiceManager.MyInstance.GetOrderShortView(_currentContext.Login, order.Id);
                // Customer checks run only if the order's B2C customer is found. A missing
                // customer skips the B2B checks, but the loaded customer is still set from a fresh
                // lookup below.
                B2CCustomerView b2cCustomer = Torvozo.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, order.B2CCustomerId);
                if (b2cCustomer != null)
                {
                    B2BCustomerView b2bCustomer = null;
                    // The order's own B2B customer takes priority; otherwise the B2C customer's
                    // B2BCustomerId is used.
                    if (!string.IsNullOrEmpty(order.B2BCustomerId))
                    {
                        b2bCustomer = Torvozo.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, order.B2BCustomerId);
                    }
                    else
                    {
                        b2bCustomer = Torvozo.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, b2cCustomer.B2BCustomerId);
                    }

                    // When no B2B customer is found and the right reports B2B as mandatory, the
                    // user is told and nothing is attached.
                    if (b2bCustomer == null)
                    {
                        ValidationView b2bCustomerMandatoryView = Torvozo.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, B2BCustomerFunctionEnum.Mandatory);
                        if (b2bCustomerMandatoryView != null && b2bCustomerMandatoryView.Value)
                        {
                            b2bCustomerMandatoryView = new ValidationView(false, FindMessage(LocalizationEnum.B2BCustomerIsMandatory));
                            HelperClass.ShowValidationViewMessage(this, b2bCustomerMandatoryView);
                            this.Cursor = oldCursor;
                            return false;
                        }
                    }

                    if (b2bCustomer != null)
                    {
                        // The validation message is always shown, and a result with Value false
                        // aborts before any customer is set.
                        ValidationView b2bCustomerValidationView = Torvozo.CashDeskServices.B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, b2bCustomer);
                        {
                            HelperClass.ShowValidationViewMessage(this, b2bCustomerValidationView);
                            if (b2bCustomerValidationView != null && !b2bCustomerValidationView.Value)
                            {
                                this.Cursor = oldCursor;
                                return false;
                            }
                        };
                    }

                    SetCurrent(b2bCustomer, _currentContext, true);
                }
                SetCurrent(Torvozo.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, order.B2CCustomerId));

                // Persistence runs only when the transaction had no order on entry, i.e. only when
                // isBeginTransaction was never set.
                if (!isBeginTransaction)
                {
                    if (startOrderCapture)
                    {
                        // OrderId is set before BeginPersistence is called, so the persisted
                        // transaction already refers to the order.
                        _currentContext.Transaction.OrderId = order.Id;
                    }
                    ValidationView transactionPersistenceView = TransactionServiceManager.MyInstance.BeginPersistence(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                    HelperClass.ShowValidationViewMessage(this, transactionPersistenceView);
                    // A null validation counts as success. saveTransaction stays true only while
                    // each later step also returns null or Value true.
                    bool saveTransaction = transactionPersistenceView == null || transactionPersistenceView.Value;

                    if (saveTransaction)
                    {
                        // This step runs only if BeginPersistence succeeded, and its message
                        // carries the order's short name as a legend.
                        ValidationView updateShiftFromOrderView = OrderServiceManager.MyInstance.UpdateShiftFromOrder(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, order);

                        string legend = FindMessage(LocalizationEnum.OrderEndLabel) + LocalizedText.Colon + " " + (orderView != null ? orderView.ShortName : string.Empty);
                        HelperClass.ShowValidationViewMessage(this, updateShiftFromOrderView, legend);
                        saveTransaction = saveTransaction && (updateShiftFromOrderView == null || updateShiftFromOrderView.Value);
                    }
                    // EndPersistence is always called, with false whenever an earlier step failed.
                    // Its own result can still turn a successful run into a failure.
                    transactionPersistenceView = TransactionServiceManager.MyInstance.EndPersistence(saveTransaction);
                    HelperClass.ShowValidationViewMessage(this, transactionPersistenceView);
                    saveTransaction = saveTransaction && (transactionPersistenceView == null || transactionPersistenceView.Value);
                    OnPropertyChanged(new PropertyChangedEventArgs("B2BCustomerInfo"));
                    // On failure, the order link is removed and the preferred B2C and B2B
                    // customers are reloaded in place of the ones just set.
                    if (!saveTransaction)
                    {
                        _currentContext.Transaction.OrderId = null;
                        // Clear loaded B2C and B2B customer
                        UpdateContextWithPreferredData(PreferredDataEnum.B2CCustomer);
                        UpdateContextWithPreferredData(PreferredDataEnum.B2BCustomer);
                        this.Cursor = oldCursor;
                        return false;
                    }
                }

                // Capture mode hides the transaction end view and shows the order's short name in
                // the information area.
                if (startOrderCapture)
                {
                    _showTransactionEnd = false;
                    string legend = FindMessage(LocalizationEnum.OrderCapture);
                    string shortName = orderView != null ? orderView.ShortName : string.Empty;
                    UpdateInformationData(false, legend, shortName);
                    OnPropertyChanged(new PropertyChangedEventArgs("LightsMode"));
                    UpdateOperationsToShowWithTransactionData();
                    UpdateActionPad();
                }
                else
                {
                    if (b2cCustomer != null)
                    {
                        _endOrderTransactionLabel = " - " + b2cCustomer.StringRepresentation;
                    }
                    // The end label is the customer's StringRepresentation followed by the order
                    // end label with the short name in brackets. For customer "Doe" and order
                    // "S12" it ends in " - Doe - <OrderEndLabel> (S12)".
                    _endOrderTransactionLabel += " - " + FindMessage(LocalizationEnum.OrderEndLabel) + " (" + (orderView != null ? orderView.ShortName : string.Empty) + ")";
                    _invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsForEndTransaction(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                    _invoiceOnDemand = false;
                    _showTransactionEnd = true;
                    // The transaction is kept as the last one before the loaded customer is
                    // cleared and ticket issuing is started for it.
                    _lastTransaction = _currentContext.Transaction;
                    UpdateOperationsToShowWithTransactionData();
                    SetCurrent((B2CCustomerView)null);
                    IssuingManager.StartTransactionTicketsIssuing(_currentContext, true);
                    UpdateOperationsToShowWithTransactionData();
                    // Flags that a new transaction is wanted once the issuing started above is
                    // done.
                    _waitIssuingDoneNewTransaction = true;
                }
            }
            else
            {
                // Ending capture leaves the end view off and fetches the invoice reports for the
                // transaction before it is persisted.
                _showTransactionEnd = false;
                _invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsForEndTransaction(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                _invoiceOnDemand = false;
                if (_invoiceReports != null && _invoiceReports.Length > 0)
                {
                    foreach (var invoiceReportView in _invoiceReports)
                    {
                        // Prompt reports ask the user first; Automatic and OnDemand reports are
                        // produced straight away; any other mode produces nothing. Each report in
                        // the list gets its own check.
                        if (invoiceReportView.ProductionMode == InvoiceProductionModeEnum.Prompt)
                        {
                            StandardMessageBoxEventArgs e1 = new StandardMessageBoxEventArgs(FindMessage(LocalizationEnum.OrderInvoicePrinting), Torvozo.Services.ApplicationServiceManager.MyInstance.GetApplicationTitle(), StandardMessageBoxButtons.YesNo, StandardMessageBoxIcon.Question, FindMessage(LocalizationEnum.ReportInvoiceTitle));
                            OnStandardMessageBoxRequired(e1);
                            if (e1.Result == StandardMessageBoxButtons.Yes)
                            {
                                DoInvoiceOfTransaction(_currentContext.Transaction);
                            }
                        }
                        else if (invoiceReportView.ProductionMode == InvoiceProductionModeEnum.Automatic || invoiceReportView.ProductionMode == InvoiceProductionModeEnum.OnDemand)
                        {
                            DoInvoiceOfTransaction(_currentContext.Transaction);
                        }
                    }
                }
                // Same begin/update/end persistence pattern as above, but here the order is
                // updated from the shift instead of the shift from the order.
                ValidationView transactionPersistenceView = TransactionServiceManager.MyInstance.BeginPersistence(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                HelperClass.ShowValidationViewMessage(this, transactionPersistenceView);
                bool saveTransaction = transactionPersistenceView == null || transactionPersistenceView.Value;

                if (saveTransaction)
                {
                    // The order is looked up by the transaction's OrderId, which is still set at
                    // this point and only cleared after a successful save.
                    OrderView transactionOrder = OrderServiceManager.MyInstance.GetOrder(_currentContext.Login, _currentContext.Transaction.OrderId);
                    ValidationView updateOrderFromShiftView = OrderServiceManager.MyInstance.UpdateOrderFromShift(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, transactionOrder);

                    ShortView orderShortView = OrderServiceManager.MyInstance.GetOrderShortView(_currentContext.Login, _currentContext.Transaction.OrderId);
                    string legend = FindMessage(LocalizationEnum.OrderEndLabel) + LocalizedText.Colon + " " + (orderShortView != null ? orderShortView.ShortName : string.Empty);
                    HelperClass.ShowValidationViewMessage(this, updateOrderFromShiftView, legend);
                    saveTransaction = saveTransaction && (updateOrderFromShiftView == null || updateOrderFromShiftView.Value);
                }

                transactionPersistenceView = TransactionServiceManager.MyInstance.EndPersistence(saveTransaction);
                HelperClass.ShowValidationViewMessage(this, transactionPersistenceView);
                saveTransaction = saveTransaction && (transactionPersistenceView == null || transactionPersistenceView.Value);

                // Unlike the capture path, a failure here keeps OrderId on the transaction, so the
                // order stays attached.
                if (!saveTransaction)
                {
                    this.Cursor = oldCursor;
                    return false;
                }
                // After a successful save the order link is dropped, preferred data is reloaded
                // and the display leaves capture mode.
                _currentContext.Transaction.OrderId = null;
                UpdateContextWithPreferredData(PreferredDataEnum.B2CCustomer);
                UpdateContextWithPreferredData(PreferredDataEnum.All);
                UpdateCurrentOperation();
                UpdateInformationData(true, null, null);
                OnPropertyChanged(new PropertyChangedEventArgs("LightsMode"));

                // Show Invoice again
                _invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsForEndTransaction(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                // Invoice reports are fetched again for the transaction, now without its order, so
                // the invoice can be shown again.
                _invoiceOnDemand = false;

                // Operations and the action pad are refreshed last, once context, reports and
                // information data are updated.
                UpdateOperationsToShowWithTransactionData();
                UpdateActionPad();
            }

            this.Cursor = oldCursor;
            return true;
        }
        #endregion
    }
}
