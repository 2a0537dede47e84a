/*
 * Decides whether one action pad button should be enabled, by turning an ActionInfoView's action,
 * and for some actions its ReferenceIds, into a boolean. A null info or a disabled CashDeskPad
 * gives false at once. While ticket issuing runs at transaction end, while issuing waits to be
 * cleared, or while orders are closing, only StopIssueProduct stays enabled. Otherwise a single
 * switch on the action combines the current context (login, shift, transaction, product
 * operation), rights fetched from service managers, and fields of this window manager such as
 * _b2cCustomer, _b2bEnabled, _operationsToDisplay and _actionPadAllowEmptyListOfData. A right
 * returned as null counts as granted for some actions and as denied for others, so each case must
 * be read on its own. Entry and exit tracing wrap the whole evaluation.
 */
#region Using

using System;
using System.Windows.Forms;
using System.Reflection;
using System.Xml.Serialization;
using System.IO;
using System.Security.Cryptography;

using TorvoZo.Resources;
using TorvoZo.Windows.Forms;

using Torvozo.Helpers;
using Torvozo.Internationalization;

using Torvozo.Services;

using Torvozo.CashDeskServices;

using Torvozo.CRMApplication;
using Torvozo.ConfiguratorApplication;

using System.Linq;

#endregion Using

namespace Torvozo.CashDeskApplication
{
    internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
    {
        #region Action state

        /// <summary>
        /// Computes the enabled state for one button each time it is called. This method keeps no
        /// cache of its own, so every call repeats the service-manager lookups its case needs, and
        /// the result reflects the context and fields as they are at that moment. Returns false for
        /// a null actionInfo, for any action without a case, and for the actions listed as handled
        /// elsewhere.
        /// </summary>
        private bool GetActionInfoEnabledValue(ActionInfoView actionInfo)
        {
            // Entry tracing runs only when method call tracking is switched on. The action name is
            // the trace argument, and it becomes an empty string when actionInfo is null, so a
            // null input cannot throw here before the guard below.
            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodInfo.GetCurrentMethod(), actionInfo != null ? ((ActionPadActionEnum)actionInfo.Action).ToString() : string.Empty);
            }

            // The try/finally pairs the entry trace with the exit trace in the finally block. The
            // exit trace therefore runs on every one of the many return paths, and also when a
            // service call throws.
            try
            {
                // A null action or a disabled pad ends the evaluation before any right is queried,
                // so a disabled pad never causes service calls.
                if (actionInfo == null || !CashDeskPad.Enabled)
                {
                    return false;
                }

                // Blocks every button but StopIssueProduct so the operator can only interrupt.
                // Example: _showTransactionEnd true and issuing not done gives StopIssueProduct
                // true and StartCommit false. With _showTransactionEnd true and issuing done, this
                // branch is skipped and the cases below decide. As a result, any later case that
                // sees issuing not done also has _showTransactionEnd false.
                if ((_showTransactionEnd && !IssuingManager.IsIssuingDone()) || _waitClearIssuingDone || _closingOrders)
                {
                    return actionInfo.Action == ActionPadActionEnum.StopIssueProduct;
                }

                // A non-empty OrderId marks the current items as belonging to a confirmed order.
                // SelectAdditionales, the payment media, display preference, order display, order
                // wizard and cash drawer closure cases disable themselves when it is set. The
                // transaction object is read here for every action that got past the checks above.
                bool isItemOfOrderConfirmed = !string.IsNullOrEmpty(_currentContext.Transaction.OrderId);

                // The raw action value is cast to ActionPadActionEnum. A value that no case lists
                // falls to default and gives false.
                switch ((ActionPadActionEnum)actionInfo.Action)
                {
                    // Enabled only when the validity start filter exists, has a date type and
                    // restrictions, and tomorrow lies within MinValue..MaxValue, with both ends
                    // included. Example: today is day 10, Min day 10 and Max day 11 give tomorrow
                    // (day 11) <= day 11, so true; with Max day 10 it is false.
                    case ActionPadActionEnum.HandlingActionPadTimeStart:
                        {
                            DateAttributeTypeView validityStartDateFilter = ProductOperationServiceManager.MyInstance.GetValidityStartDateFilter(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                            // The following statement is used to define whether the CommandWindowHandlingActionPadTimeStart should be enabled or not.
                            return validityStartDateFilter != null && validityStartDateFilter.DateType != DateAttributeTypeEnum.None && validityStartDateFilter.AttributeValueRestrictions != AttributeValueRestrictionsEnum.None
                                && DateTime.Today.AddDays(1) >= validityStartDateFilter.MinValue && DateTime.Today.AddDays(1) <= validityStartDateFilter.MaxValue;
                        }

                    // Uses the same validity start filter test as the time-start case but without
                    // the tomorrow range check, so a filter whose range has already ended still
                    // enables this button.
                    case ActionPadActionEnum.HandlingActionPadDateTime:
                        {
                            DateAttributeTypeView validityStartDateFilter = ProductOperationServiceManager.MyInstance.GetValidityStartDateFilter(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                            // The following statement is used to define whether the CommandWindowHandlingActionPadDateTime should be enabled or not.
                            return validityStartDateFilter != null && validityStartDateFilter.DateType != DateAttributeTypeEnum.None && validityStartDateFilter.AttributeValueRestrictions != AttributeValueRestrictionsEnum.None;
                        }

                    // Reads the start time filter, not the start date filter. Only a DateOnly type
                    // disables it, so a filter with DateType None passes the type test as long as
                    // it has restrictions and is not null.
                    case ActionPadActionEnum.HandlingActionPadTime:
                        {
                            DateAttributeTypeView validityStartTimeFilter = ProductOperationServiceManager.MyInstance.GetValidityStartTimeFilter(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                            // The following statement is used to define whether the CommandWindowHandlingActionPadTime should be enabled or not.
                            return validityStartTimeFilter != null && validityStartTimeFilter.DateType != DateAttributeTypeEnum.DateOnly && validityStartTimeFilter.AttributeValueRestrictions != AttributeValueRestrictionsEnum.None;
                        }
                    // Reads the Overbook product right. A null right counts as granted, so the
                    // button is disabled only when the service explicitly returns false.
                    case ActionPadActionEnum.SelectOverbookingLimit:
                        {
                            ValidationView overbookingLimit = ProductOperationServiceManager.MyInstance.GetProductRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, ProductFunctionEnum.Overbook);

                            return overbookingLimit == null || overbookingLimit.Value;
                        }
                    case ActionPadActionEnum.SelectB2CCustomer:
                        {
                            // Depends only on the CRM permission for the B2C customer object pad,
                            // checked with the services login.
                            return CRMApplicationHelper.IsB2CCustomerObjectPadAllowed(_currentContext.Login.GetServicesLogin());
                        }
                    case ActionPadActionEnum.DisplayB2CCustomerFamily:
                        {
                            // Showing the family needs three things: the same object pad
                            // permission, a selected B2C customer, and a non-empty FamilyId on
                            // that customer. The customer checks short-circuit after the
                            // permission query, so the query always runs.
                            var b2cCustomerObjectPadAllowed = CRMApplicationHelper.IsB2CCustomerObjectPadAllowed(_currentContext.Login.GetServicesLogin());

                            return b2cCustomerObjectPadAllowed &&
                                   _b2cCustomer != null &&
                                   !string.IsNullOrEmpty(_b2cCustomer.FamilyId);
                        }

                    case ActionPadActionEnum.GroupWizard:
                        {
                            // Depends only on the CRM permission for the group wizard.
                            return CRMApplicationHelper.IsGroupWizardAllowed(_currentContext.Login.GetServicesLogin());
                        }
                    case ActionPadActionEnum.SelectConsumerCategory:
                    case ActionPadActionEnum.SelectValidityCategory:
                    case ActionPadActionEnum.SelectProduct:
                    case ActionPadActionEnum.SelectAdditionales:
                        {
                            // These four actions share one customer-selection permission query.
                            // The inner switch then re-dispatches on the same action, so only
                            // these four labels can reach it.
                            bool b2cCustomerSelectionAllowed = CRMApplicationHelper.IsB2CCustomerSelectionAllowed(_currentContext.Login.GetServicesLogin());

                            switch ((ActionPadActionEnum)actionInfo.Action)
                            {
                                // If customer selection is allowed only then ConsumerCategory, Validity, Products, Acessories can be enabled
                                case ActionPadActionEnum.SelectConsumerCategory:
                                case ActionPadActionEnum.SelectValidityCategory:
                                case ActionPadActionEnum.SelectProduct:
                                    {
                                        // Consumer category, validity category and product
                                        // selection follow the customer-selection permission and
                                        // nothing else.
                                        return b2cCustomerSelectionAllowed;
                                    }
                                case ActionPadActionEnum.SelectAdditionales:
                                    {
                                        // Additionals also need a login mode other than ActionPad,
                                        // no confirmed order, and finished issuing. Each line ANDs
                                        // one more condition onto enabled. Because &&
                                        // short-circuits, IsIssuingDone is called only when all
                                        // earlier conditions hold.
                                        bool enabled = b2cCustomerSelectionAllowed;
                                        enabled = enabled && _currentContext.Login.LoginMode != LoginModeEnum.ActionPad;
                                        enabled = enabled && !isItemOfOrderConfirmed;
                                        enabled = enabled && IssuingManager.IsIssuingDone();
                                        return enabled;
                                    }
                                case ActionPadActionEnum.SelectB2CCustomerFamilyMember:
                                default:
                                    {
                                        return false;
                                    }
                            }
                        }
                    case ActionPadActionEnum.SelectB2BCustomer:
                        {
                            // Selecting a B2B customer is blocked when B2B is switched off, or
                            // when the selected B2C customer already carries a B2BCustomerId.
                            if (!_b2bEnabled || (_b2cCustomer != null && !string.IsNullOrEmpty(_b2cCustomer.B2BCustomerId)))
                            {
                                return false;
                            }

                            // B2B customer might be preselected because it is not allowed to change
                            ValidationView b2bFunctionRight = B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, B2BCustomerFunctionEnum.Add);
                            // The Add right enables the button when it is null or granted. When
                            // Add is explicitly denied, the Select right below gets a second
                            // chance. Example: Add false and Select null gives true; Add false and
                            // Select false gives false.
                            if (b2bFunctionRight == null || b2bFunctionRight.Value)
                            {
                                return true;
                            }

                            // B2B customer could be preselected because once B2C customer was selected and B2B services
                            // were called for the B2C customer and it could be possible to select several B2B customers attached
                            // to the B2C customer but only one was found as appropriate
                            b2bFunctionRight = B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, B2BCustomerFunctionEnum.Select);
                            // Uses the same null-as-granted rule for the Select right. This is the
                            // last chance before the button is disabled.
                            if (b2bFunctionRight == null || b2bFunctionRight.Value)
                            {
                                return true;
                            }

                            return false;
                        }
                    case ActionPadActionEnum.OpenB2BCustomer:
                        {
                            // Opening a B2B customer uses the same B2B guard as selecting one. It
                            // checks only the Add right, with no Select fallback, so an explicitly
                            // denied Add disables it.
                            if (!_b2bEnabled || (_b2cCustomer != null && !string.IsNullOrEmpty(_b2cCustomer.B2BCustomerId)))
                            {
                                return false;
                            }

                            ValidationView b2bFunctionRight = B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, B2BCustomerFunctionEnum.Add);

                            return b2bFunctionRight == null || b2bFunctionRight.Value;
                        }

                    case ActionPadActionEnum.SelectBarcodeProduct:
                    case ActionPadActionEnum.SelectDataCarrierProduct:
                        {
                            // Data carrier id given
                            if (!string.IsNullOrEmpty(_currentContext.ProductOperation.DataCarrierId) ||
                                !string.IsNullOrEmpty(_currentContext.Transaction.DataCarrierId))
                            {
                                return false;
                            }

                            // functionality not enabled?
                            ValidationView b2bFunctionRight = B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, B2BCustomerFunctionEnum.Add);
                            // Disabled when the Add right is explicitly denied, when B2B is
                            // switched off, or when the B2C customer is already linked to a B2B
                            // customer. Unlike SelectB2BCustomer, a denied Add right is not
                            // rescued by the Select right here.
                            if ((b2bFunctionRight != null && !b2bFunctionRight.Value) ||
                                (!_b2bEnabled || (_b2cCustomer != null && !string.IsNullOrEmpty(_b2cCustomer.B2BCustomerId))))
                            {
                                return false;
                            }

                            // product not found?
                            if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
                            {
                                // basket/catalogs belong to a company - no need to search for company
                                b2bFunctionRight = B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, B2BCustomerFunctionEnum.Read);

                                // With no reference ids, the result depends on how many B2B
                                // customers the service returns for the current product operation.
                                // The required count is set by the Read right fetched just above.
                                B2BCustomerView[] b2bCustomers = B2BCustomerServiceManager.MyInstance.GetB2BCustomers(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                                // If the Read right is explicitly denied, the threshold is 0, so a
                                // single customer is enough. If the right is null or granted, more
                                // than one customer is needed. Example: one customer with Read
                                // false gives 1 > 0, true; the same customer with Read null gives
                                // 1 > 1, false. A null array gives false in both cases.
                                if (b2bCustomers != null && b2bCustomers.Length > ((b2bFunctionRight != null && !b2bFunctionRight.Value) ? 0 : 1))
                                {
                                    return true;
                                }
                                return false;
                            }
                            // product found
                            else
                            {
                                // With reference ids present, the button points at a specific
                                // product, so it is enabled without a customer count.
                                return true;
                            }
                        }
                    case ActionPadActionEnum.SelectCatalog:
                    case ActionPadActionEnum.FavoritesCatalog:
                        {
                            // Top-level catalog and favorites catalog buttons are always enabled
                            // once the guards at the top pass.
                            return true;
                        }
                    case ActionPadActionEnum.SelectCatalogCatalog:
                    case ActionPadActionEnum.SelectCatalogSearch:
                        {
                            // Category and search sub-list buttons follow one rule here and for
                            // prices, product categories, consumer categories, validity categories
                            // and products. _actionPadAllowEmptyListOfData enables them outright.
                            // Without it, they need either reference ids or more than one entry
                            // from the service.
                            if (_actionPadAllowEmptyListOfData)
                            {
                                return true;
                            }
                            if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
                            {
                                // Example: two catalogs give true; one catalog, none, or a null
                                // array give false.
                                CatalogView[] catalogs = ProductOperationServiceManager.MyInstance.GetCatalogs(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                                return catalogs != null && catalogs.Length > 1;
                            }
                            return true;
                        }
                    case ActionPadActionEnum.SelectPrice:
                    case ActionPadActionEnum.FavoritesPrice:
                        {
                            // Top-level price and favorites price buttons are unconditionally
                            // enabled.
                            return true;
                        }
                    case ActionPadActionEnum.SelectPricePrice:
                    case ActionPadActionEnum.SelectPriceSearch:
                        {
                            if (_actionPadAllowEmptyListOfData)
                            {
                                return true;
                            }
                            if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
                            {
                                // Only price categories with Enabled set are counted, unlike the
                                // plain length checks used for the other lists.
                                PriceCategoryView[] priceCategories = ProductOperationServiceManager.MyInstance.GetPriceCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                                if (priceCategories != null)
                                {
                                    int countAll = 0;

                                    // The loop returns as soon as a second enabled category is
                                    // seen, so the rest are not inspected. Example: [enabled,
                                    // disabled, enabled] counts 1, 1, 2 and returns true on the
                                    // third. A null array, or fewer than two enabled entries,
                                    // reaches the false below.
                                    foreach (PriceCategoryView priceCategory in priceCategories)
                                    {
                                        if (priceCategory.Enabled)
                                        {
                                            countAll++;
                                        }
                                        if (countAll > 1)
                                        {
                                            return true;
                                        }
                                    }
                                }

                                return false;
                            }
                            return true;
                        }
                    case ActionPadActionEnum.SelectProductCategory:
                    case ActionPadActionEnum.FavoritesProductCategory:
                        {
                            // Top-level product category and favorites buttons are unconditionally
                            // enabled.
                            return true;
                        }
                    case ActionPadActionEnum.SelectProductCategoryCategory:
                    case ActionPadActionEnum.SelectProductCategorySearch:
                        {
                            if (_actionPadAllowEmptyListOfData)
                            {
                                return true;
                            }
                            if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
                            {
                                // Needs more than one product category from the service when no
                                // reference ids are given, the same threshold as for catalogs.
                                ProductCategoryView[] productCategories = ProductOperationServiceManager.MyInstance.GetProductCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                                return productCategories != null && productCategories.Length > 1;
                            }
                            return true;
                        }
                    case ActionPadActionEnum.SelectConsumerCategoryConsumerCategory:
                    case ActionPadActionEnum.FavoritesConsumerCategory:
                        {
                            // Consumer category leaf and favorites buttons are unconditionally
                            // enabled.
                            return true;
                        }
                    case ActionPadActionEnum.SelectConsumerCategoryCategory:
                    case ActionPadActionEnum.SelectConsumerCategorySearch:
                        {
                            if (_actionPadAllowEmptyListOfData)
                            {
                                return true;
                            }
                            if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
                            {
                                // Needs more than one consumer category when no reference ids are
                                // given. A null result disables the button.
                                ConsumerCategoryView[] consumerCategories = ProductOperationServiceManager.MyInstance.GetConsumerCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                                return consumerCategories != null && consumerCategories.Length > 1;
                            }
                            return true;
                        }
                    case ActionPadActionEnum.SelectValidityCategoryValidity:
                    case ActionPadActionEnum.FavoritesValidityCategory:
                        {
                            // Validity category leaf and favorites buttons are unconditionally
                            // enabled.
                            return true;
                        }
                    case ActionPadActionEnum.SelectValidityCategoryCategory:
                    case ActionPadActionEnum.SelectValidityCategorySearch:
                        {
                            if (_actionPadAllowEmptyListOfData)
                            {
                                return true;
                            }
                            if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
                            {
                                // Needs more than one validity category when no reference ids are
                                // given.
                                ValidityCategoryView[] validityCategories = ProductOperationServiceManager.MyInstance.GetValidityCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                                return validityCategories != null && validityCategories.Length > 1;
                            }

                            return true;
                        }
                    case ActionPadActionEnum.SelectProductProduct:
                    case ActionPadActionEnum.FavoritesProduct:
                        {
                            // Product leaf and favorites product buttons are unconditionally
                            // enabled.
                            return true;
                        }
                    case ActionPadActionEnum.SelectProductCategory2:
                    case ActionPadActionEnum.SelectProductSearch:
                        {
                            if (_actionPadAllowEmptyListOfData)
                            {
                                return true;
                            }
                            if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
                            {
                                // Needs more than one product for the current product operation
                                // when no reference ids are given.
                                ProductView[] products = ProductOperationServiceManager.MyInstance.GetProducts(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                                return products != null && products.Length > 1;
                            }
                            return true;
                        }
                    case ActionPadActionEnum.SelectAdditionalesAdditional:
                    case ActionPadActionEnum.FavoritesBasket:
                    case ActionPadActionEnum.FavoritesAdditioneles:
                    case ActionPadActionEnum.SelectAdressAdress:
                        {
                            // Leaf buttons for additionals, addresses and the favorites basket are
                            // unconditionally enabled.
                            return true;
                        }

                    case ActionPadActionEnum.SelectAdditionalesCategory:
                    case ActionPadActionEnum.SelectAdditionalesSearch:
                    case ActionPadActionEnum.SelectAdressCategory:
                    case ActionPadActionEnum.SelectAdressSearch:
                    case ActionPadActionEnum.CategoryClimWithTitlesProductType:
                    case ActionPadActionEnum.CategoryClimWithoutTitlesProductType:
                    case ActionPadActionEnum.CategoryWithTitlesProductType:
                    case ActionPadActionEnum.CategoryWithoutTitlesProductType:
                        {
                            // These category and search buttons ignore reference ids. Only the
                            // empty-list flag or the product count below decides them.
                            if (_actionPadAllowEmptyListOfData)
                            {
                                return true;
                            }

                            // The filter starts as None. The address category and search actions
                            // have no case in the switch below, so they query with None.
                            ProductTypeFilterEnum productTypeFilter = ProductTypeFilterEnum.None;

                            // Clim title and no-title categories map to ClimCards, the plain title
                            // and no-title categories map to SkiPasses, and the additionals
                            // category and search map to Additionals.
                            switch ((ActionPadActionEnum)actionInfo.Action)
                            {
                                case ActionPadActionEnum.CategoryClimWithTitlesProductType:
                                case ActionPadActionEnum.CategoryClimWithoutTitlesProductType:
                                {
                                    productTypeFilter = ProductTypeFilterEnum.ClimCards;
                                    break;
                                }
                                case ActionPadActionEnum.CategoryWithTitlesProductType:
                                case ActionPadActionEnum.CategoryWithoutTitlesProductType:
                                {
                                    productTypeFilter = ProductTypeFilterEnum.SkiPasses;
                                    break;
                                }
                                case ActionPadActionEnum.SelectAdditionalesCategory:
                                case ActionPadActionEnum.SelectAdditionalesSearch:
                                {
                                    productTypeFilter = ProductTypeFilterEnum.Additionals;
                                    break;
                                }
                            }

                            // Products are fetched from the categories with the chosen filter.
                            // More than one product is needed, so a single match or a null array
                            // disables the button.
                            ProductView[] products = ProductOperationServiceManager.MyInstance.GetProductsFromCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, productTypeFilter);

                            return products != null && products.Length > 1;
                        }
                    case ActionPadActionEnum.StartCommit:
                        {
                            // The first route enables the commit when either the transaction end
                            // is shown or there is nothing to display, and in both cases issuing
                            // must be done and the current operation valid. Example:
                            // _showTransactionEnd true, issuing done and the operation valid gives
                            // true.
                            if ((_showTransactionEnd || _operationsToDisplay == null || _operationsToDisplay.Count == 0) && IssuingManager.IsIssuingDone() && _isCurrentOperationValid)
                            {
                                return true;
                            }
                            else if (_operationsToDisplay != null && _operationsToDisplay.Count > 0 && _operationsToDisplay[_operationsToDisplay.Count - 1].Type != OperationTypeEnum.Cancel && _isCurrentOperationValid)
                            {
                                // The second route needs at least one displayed operation whose
                                // last entry is not of type Cancel, plus a valid current
                                // operation. It does not ask whether issuing is done. Example: two
                                // displayed operations, the last being a Cancel, give false unless
                                // the first route already applied.
                                return true;
                            }

                            return false;
                        }
                    case ActionPadActionEnum.NewOrder:
                        {
                            // If new order is not allowed then get enabled property of Cancel Order
                            ValidationView cancelOrderRight = ShiftServiceManager.MyInstance.GetShiftRight(_currentContext.Login, _currentContext.Shift, ShiftFunctionEnum.CancelOrder);

                            // Product operations are fetched before the right is evaluated. The
                            // service call therefore runs even when the CancelOrder right alone
                            // would enable the button.
                            ProductOperationView[] operations = TransactionServiceManager.MyInstance.GetProductOperations(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);

                            // Enabled when the CancelOrder right is null or granted. When that
                            // right is explicitly denied, it needs a transaction with at least one
                            // product operation and no transaction end view.
                            return (cancelOrderRight == null || cancelOrderRight.Value ||
                                    (_currentContext.Transaction != null
                                    && operations != null && operations.Length > 0 && !_showTransactionEnd));
                        }
                    case ActionPadActionEnum.CancelProductOperation:
                    case ActionPadActionEnum.CancelOrder:
                    case ActionPadActionEnum.CancelTransaction:
                        {
                            // Cancelling needs a transaction, at least one product operation, and
                            // no transaction end view. A null or empty operations array disables
                            // all three cancel buttons.
                            ProductOperationView[] operations = TransactionServiceManager.MyInstance.GetProductOperations(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);

                            return (_currentContext.Transaction != null
                                    && operations != null && operations.Length > 0 && !_showTransactionEnd);
                        }
                    case ActionPadActionEnum.StartIssueProduct:
                        {
                            // Starting to issue is not offered in ActionPad login mode or while
                            // issuing is still in progress.
                            if (_currentContext.Login.LoginMode == LoginModeEnum.ActionPad || !IssuingManager.IsIssuingDone())
                            {
                                return false;
                            }

                            ValidationView startIssueProductServiceView = IssuingServiceManager.MyInstance.GetIssuingRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, IssuingFunctionEnum.StartIssueProduct);
                            // The StartIssueProduct issuing right then decides, with a null right
                            // counting as granted.
                            return startIssueProductServiceView == null || startIssueProductServiceView.Value;
                        }
                    case ActionPadActionEnum.StopIssueProduct:
                        {
                            // Stop is the mirror of start: enabled only while issuing is still in
                            // progress, and outside ActionPad mode.
                            return _currentContext.Login.LoginMode != LoginModeEnum.ActionPad && !IssuingManager.IsIssuingDone();
                        }
                    case ActionPadActionEnum.TransactionEndPreviousPage:
                        {
                            // Paging backward works only in the transaction end view and only when
                            // there is at least one operation to show.
                            return _showTransactionEnd && _operationsToDisplay.Count > 0;
                        }
                    case ActionPadActionEnum.TransactionEndNextPage:
                        {
                            // Uses the same condition as previous page. Neither paging button
                            // looks at the current page position.
                            return _showTransactionEnd && _operationsToDisplay.Count > 0;
                        }
                    case ActionPadActionEnum.TransactionEndPrintTicket:
                    case ActionPadActionEnum.TransactionEndTicketOutput:
                        {
                            // Ticket printing and ticket output share the start-issue gate: no
                            // ActionPad mode and issuing finished.
                            if (_currentContext.Login.LoginMode == LoginModeEnum.ActionPad || !IssuingManager.IsIssuingDone())
                            {
                                return false;
                            }

                            ValidationView printDatacarrierServiceView = DataCarrierServiceManager.MyInstance.GetDataCarrierRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, DataCarrierFunctionEnum.Print);

                            // After the gate, the data carrier Print right decides, with a null
                            // right counting as granted.
                            return printDatacarrierServiceView == null || printDatacarrierServiceView.Value;
                        }
                    case ActionPadActionEnum.SelectPaymentMedium:
                    case ActionPadActionEnum.SelectPaymentMediumCard:
                    case ActionPadActionEnum.SelectPaymentMediumVoucher:
                    case ActionPadActionEnum.SelectPaymentMediumTerminal:
                        {
                            // Payment media need a login mode other than ActionPad, no confirmed
                            // order, and finished issuing.
                            return (_currentContext.Login.LoginMode != LoginModeEnum.ActionPad && !isItemOfOrderConfirmed && IssuingManager.IsIssuingDone());
                        }
                    case ActionPadActionEnum.DisplayCashRegister:
                        {
                            // Displaying the cash register needs a selected operation and a login
                            // mode other than ActionPad.
                            if (_currentContext.Login.LoginMode == LoginModeEnum.ActionPad || this.SelectedOperation == null)
                            {
                                return false;
                            }

                            ValidationView issuingConfigurationModification = IssuingServiceManager.MyInstance.GetIssuingRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, IssuingFunctionEnum.Add);
                            // The issuing Add right then decides, with a null right counting as
                            // granted.
                            return issuingConfigurationModification == null || issuingConfigurationModification.Value;
                        }
                    case ActionPadActionEnum.DisplayQuantity:
                        {
                            // Quantity keys carry their character in the first reference id, so a
                            // key without reference ids is disabled.
                            if (actionInfo.ReferenceIds == null || actionInfo.ReferenceIds.Length == 0)
                            {
                                return false;
                            }
                            char referenceIdA = HelperClass.GetCharFromReferenceId(actionInfo.ReferenceIds[0]);

                            // The minus key is enabled only when no quantity filter exists or the
                            // filter allows negatives. Example: MinValue 0 gives false; MinValue
                            // -5 gives true.
                            if (referenceIdA == '-')
                            {
                                NumericAttributeTypeView quantityFilter = ProductOperationServiceManager.MyInstance.GetQuantityFilter(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                                return (quantityFilter == null || quantityFilter.MinValue < 0);
                            }
                            else
                            {
                                // Any other key is enabled when HelperClass accepts its character
                                // for numbers and it is not HelperClass.CharDecimal, so the
                                // decimal-separator key stays disabled for quantity entry.
                                return HelperClass.IsOKForNumbers(referenceIdA) && (referenceIdA != HelperClass.CharDecimal);
                            }
                        }
                    case ActionPadActionEnum.SelectDisplayPreference:
                    case ActionPadActionEnum.DisplayOtherProductOperations:
                        {
                            // A confirmed order disables both the display preference button and
                            // the other product operations button before any permission is
                            // checked.
                            if (isItemOfOrderConfirmed)
                            {
                                return false;
                            }

                            // Otherwise the configurator permission for the display preference
                            // object pad decides.
                            return ConfiguratorApplicationHelper.IsDisplayPreferenceObjectPadAllowed(_currentContext.Login.GetServicesLogin());
                        }
                    case ActionPadActionEnum.SelectLoginProperty:
                        {
                            // Login properties are unavailable in ActionPad login mode.
                            if (_currentContext.Login.LoginMode == LoginModeEnum.ActionPad)
                            {
                                return false;
                            }
                            ValidationView login = LoginServiceManager.MyInstance.GetLoginRight(_currentContext.Login, LoginFunctionEnum.Add);

                            // The login Add right then decides, with a null right counting as
                            // granted.
                            return login == null || login.Value;
                        }
                    case ActionPadActionEnum.SelectActionPad:
                        {
                            // Switching to another action pad needs a non-empty first reference
                            // id.
                            return actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0 && !string.IsNullOrEmpty(actionInfo.ReferenceIds[0]);
                        }
                    case ActionPadActionEnum.DisplayReport:
                        {
                            if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0 && !string.IsNullOrEmpty(actionInfo.ReferenceIds[0]))
                            {
                                // The first reference id is compared with ReportTypeEnum names. A
                                // shift report needs the PrintData shift right explicitly granted,
                                // so a null right disables it here.
                                if (actionInfo.ReferenceIds[0] == ReportTypeEnum.ShiftReport.ToString())
                                {
                                    ValidationView shiftReportPrint = ShiftServiceManager.MyInstance.GetShiftRight(_currentContext.Login, _currentContext.Shift, ShiftFunctionEnum.PrintData);

                                    return shiftReportPrint != null && shiftReportPrint.Value;
                                }
                                else if (actionInfo.ReferenceIds[0] == ReportTypeEnum.OrderReport.ToString())
                                {
                                    // An order report depends only on the CRM order report
                                    // permission.
                                    return CRMApplicationHelper.IsOrderReportAllowed(_currentContext.Login.GetServicesLogin());
                                }
                                else if (actionInfo.ReferenceIds[0] == ReportTypeEnum.ClimReport.ToString())
                                {
                                    ValidationView shiftReportCreate = ShiftServiceManager.MyInstance.GetShiftRight(_currentContext.Login, _currentContext.Shift, ShiftFunctionEnum.PrintData);

                                    // A clim report needs both the explicitly granted PrintData
                                    // right and the order report permission.
                                    return shiftReportCreate != null && shiftReportCreate.Value && CRMApplicationHelper.IsOrderReportAllowed(_currentContext.Login.GetServicesLogin());
                                }
                            }

                            // Any other report id, or no reference id at all, leaves the report
                            // button enabled.
                            return true;
                        }
                    case ActionPadActionEnum.DisplayOrder:
                    case ActionPadActionEnum.DisplayBarcodeTransaction:
                        {
                            // A confirmed order disables order display and barcode transaction
                            // display.
                            if (isItemOfOrderConfirmed)
                            {
                                return false;
                            }

                            // DisplayOrder checks ReadOrder; the barcode transaction action checks
                            // ReadTransaction.
                            ValidationView shiftFunctionRight = ShiftServiceManager.MyInstance.GetShiftRight(_currentContext.Login, _currentContext.Shift, actionInfo.Action == ActionPadActionEnum.DisplayOrder ?
                                                                                                                                                                             ShiftFunctionEnum.ReadOrder :
                                                                                                                                                                             ShiftFunctionEnum.ReadTransaction);

                            // A null shift right disables the button here, unlike the
                            // null-as-granted rights used elsewhere.
                            return shiftFunctionRight != null && shiftFunctionRight.Value;
                        }

                    case ActionPadActionEnum.GetOrderWizard:
                    case ActionPadActionEnum.PayOrder:
                    case ActionPadActionEnum.ConfirmOrder:
                    case ActionPadActionEnum.FinishOrder:
                        {
                            // The order wizard and the pay, confirm and finish order buttons are
                            // blocked when items belong to a confirmed order, in ActionPad mode,
                            // or while another order's operations are displayed outside the
                            // transaction end view.
                            if (isItemOfOrderConfirmed ||
                                _currentContext.Login.LoginMode == LoginModeEnum.ActionPad ||
                                (!_showTransactionEnd && _operationsToDisplay != null && _operationsToDisplay.Count > 0) /*another order in display*/)
                            {
                                return false;
                            }

                            // Once none of those blocks apply, the CRM permission for the order
                            // object pad decides.
                            return CRMApplicationHelper.IsOrderObjectPadAllowed(_currentContext.Login.GetServicesLogin());
                        }
                    case ActionPadActionEnum.ClosureCashDrawer:
                        {
                            // Closing the cash drawer is blocked when items belong to a confirmed
                            // order or in ActionPad mode.
                            if (isItemOfOrderConfirmed || _currentContext.Login.LoginMode == LoginModeEnum.ActionPad)
                            {
                                return false;
                            }

                            ValidationView cashDrawerAddServiceView = CashDrawerServiceManager.MyInstance.GetCashDrawerRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, CashDrawerFunctionEnum.Add);
                            // The cash drawer Add right then decides, with a null right counting
                            // as granted.
                            return cashDrawerAddServiceView == null || cashDrawerAddServiceView.Value;
                        }

                    case ActionPadActionEnum.UpdateIssueDevice:
                        {
                            IssuingDeviceCapabilityEnum deviceCapability = IssuingServiceManager.MyInstance.GetIssuingDeviceCapabilities();

                            // Enabled when the issuing device reports any capability other than
                            // None.
                            return (deviceCapability != IssuingDeviceCapabilityEnum.None);
                        }
                    case ActionPadActionEnum.UpdateApplicationSoftware:
                        {
                            ValidationView updateSoftwareServiceView = ApplicationServiceManager.MyInstance.IsApplicationSoftwareUpdateAllowed(_currentContext.Login.GetServicesLogin());

                            // The software update permission counts as granted when the service
                            // returns null.
                            return updateSoftwareServiceView == null || updateSoftwareServiceView.Value;
                        }
                    case ActionPadActionEnum.DisplayHelp:
                        {
                            string helpFilePath = ApplicationServiceManager.MyInstance.GetHelpFilePath(_currentContext.Login.GetServicesLogin());

                            // Needs a non-empty help file path and a file that exists on disk.
                            // File.Exists runs on every evaluation, so a file removed later
                            // disables the button on the next refresh.
                            return !string.IsNullOrEmpty(helpFilePath) && File.Exists(helpFilePath);
                        }

                    case ActionPadActionEnum.PreferredIssuingMediaTypeAll:
                    case ActionPadActionEnum.PreferredIssuingMediaTypeCardReferenceOnly:
                    case ActionPadActionEnum.PreferredIssuingMediaTypePaperReferenceOnly:
                        {
                            // The media type starts as Unknown and is replaced by the switch
                            // below. Every action that reaches this case has a matching label
                            // there.
                            IssuingMediaTypeEnum issuingMediaType = IssuingMediaTypeEnum.Unknown;
                            switch ((ActionPadActionEnum)actionInfo.Action)
                            {
                                case ActionPadActionEnum.PreferredIssuingMediaTypeAll:
                                    {
                                        issuingMediaType = IssuingMediaTypeEnum.All;
                                        break;
                                    }

                                case ActionPadActionEnum.PreferredIssuingMediaTypeCardReferenceOnly:
                                    {
                                        issuingMediaType = IssuingMediaTypeEnum.CardReference;
                                        break;
                                    }

                                case ActionPadActionEnum.PreferredIssuingMediaTypePaperReferenceOnly:
                                    {
                                        issuingMediaType = IssuingMediaTypeEnum.PaperReference;
                                        break;
                                    }
                            }

                            // The service validates the preferred media type for the current
                            // product operation. A null result disables the button.
                            ValidationView preferredIssuingMediaType = ProductOperationServiceManager.MyInstance.ValidatePreferredIssuingMediaType(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, issuingMediaType);
                            return (preferredIssuingMediaType != null && preferredIssuingMediaType.Value);
                        }
                    case ActionPadActionEnum.OnLineConfiguration:
                        {
                            // Configuration buttons from here down, other than
                            // ShowPriceCategoryPrices and LetterConfiguration, need their service
                            // to return an explicitly true view; a null view disables them.
                            ValidationView onLineConfigurationModification = OnLineServiceManager.MyInstance.IsOnLineConfigurationModificationAllowed(_currentContext.Login);
                            return (onLineConfigurationModification != null && onLineConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.IssuingConfiguration:
                        {
                            ValidationView issuingConfigurationModification = IssuingServiceManager.MyInstance.IsIssuingConfigurationModificationAllowed(_currentContext.Login);
                            return (issuingConfigurationModification != null && issuingConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.LoginConfigurationShowPriceCategoryPrices:
                        {
                            // Unlike the other configuration rights, the ShowPriceCategoryPrices
                            // login right counts as granted when null.
                            ValidationView showPriceCategoryPrices = LoginServiceManager.MyInstance.GetLoginRight(_currentContext.Login, LoginFunctionEnum.ShowPriceCategoryPrices);
                            return (showPriceCategoryPrices == null || showPriceCategoryPrices.Value);
                        }
                    case ActionPadActionEnum.FiscalDeviceConfiguration:
                        {
                            ValidationView fiscalDeviceConfigurationModification = FiscalDeviceConfigurationServiceManager.MyInstance.IsFiscalDeviceConfigurationModificationAllowed(_currentContext.Login);
                            return (fiscalDeviceConfigurationModification != null && fiscalDeviceConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.PaymentTerminalConfiguration:
                        {
                            ValidationView paymentTerminalConfigurationModification = PaymentTerminalConfigurationServiceManager.MyInstance.IsPaymentTerminalConfigurationModificationAllowed(_currentContext.Login);
                            return (paymentTerminalConfigurationModification != null && paymentTerminalConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.CustomerDisplayConfiguration:
                        {
                            ValidationView customerDisplayConfigurationModification = CustomerDisplayConfigurationServiceManager.MyInstance.IsCustomerDisplayConfigurationModificationAllowed(_currentContext.Login);
                            return (customerDisplayConfigurationModification != null && customerDisplayConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.TraceClassConfiguration:
                        {
                            ValidationView traceClassConfigurationModification = TraceServiceManager.MyInstance.IsTraceConfigurationModificationAllowed(_currentContext.Login);
                            return (traceClassConfigurationModification != null && traceClassConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.EMailConfiguration:
                        {
                            // The e-mail check takes the services login, while the other
                            // configuration checks here take the context login directly.
                            ValidationView traceClassConfigurationModification = EMailServiceManager.MyInstance.IsEMailConfigurationModificationAllowed(_currentContext.Login.GetServicesLogin());
                            return (traceClassConfigurationModification != null && traceClassConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.LetterConfiguration:
                        {
                            // Letter configuration is a plain CRM boolean, with no ValidationView
                            // involved.
                            return CRMApplicationHelper.IsLetterConfigurationModificationAllowed(_currentContext.Login.GetServicesLogin());
                        }
                    case ActionPadActionEnum.ReceiptConfiguration:
                        {
                            ValidationView receiptConfigurationModification = ReceiptConfigurationServiceManager.MyInstance.IsReceiptConfigurationModificationAllowed(_currentContext.Login);
                            return (receiptConfigurationModification != null && receiptConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.PreferencesConfiguration:
                        {
                            ValidationView preferencesConfigurationModification = PreferencesServiceManager.MyInstance.IsPreferencesModificationAllowed(_currentContext.Login);
                            return (preferencesConfigurationModification != null && preferencesConfigurationModification.Value);
                        }
                    case ActionPadActionEnum.LoadFavorites:
                        {
                            // Favorites can be loaded only once the favorite custom panel has been
                            // created.
                            return _actionPadFavoriteCustomPanel != null;
                        }
                    // cases covered by ActionPadActionHandler.GetActionInfoEnabledValue
                    case ActionPadActionEnum.SelectB2CCustomerFamilyMember:
                    case ActionPadActionEnum.ReturnApplication:
                    case ActionPadActionEnum.ReturnCatalog:
                    case ActionPadActionEnum.ReturnConsumerCategory:
                    case ActionPadActionEnum.ReturnPrice:
                    case ActionPadActionEnum.ReturnProduct:
                    case ActionPadActionEnum.ReturnProductCategory:
                    case ActionPadActionEnum.ReturnValidityCategory:
                    case ActionPadActionEnum.ReturnAdditional:
                    case ActionPadActionEnum.CloseApplication:
                    case ActionPadActionEnum.SetOrderClosureAccountingDateNow:
                    case ActionPadActionEnum.GoEndCashDesk:
                        {
                            return false;
                        }
                    // cases that don't have a state (button has only one state)
                    case ActionPadActionEnum.ReturnActionPad:
                    case ActionPadActionEnum.SelectDeposit:
                    case ActionPadActionEnum.FrontalFeed:
                    case ActionPadActionEnum.SynchronousDisplay:
                    case ActionPadActionEnum.AutomaticEditing:
                    case ActionPadActionEnum.UpdateAllOnlineEntity:
                    case ActionPadActionEnum.AboutForm:
                    case ActionPadActionEnum.TraceWindow:
                    case ActionPadActionEnum.SendMail:
                    case ActionPadActionEnum.PrintVariableTextOnTicket:
                    case ActionPadActionEnum.LaunchApplication:
                    case ActionPadActionEnum.ConfigurationAutomaticLogin:
                    case ActionPadActionEnum.ConnectDisconnect:
                    case ActionPadActionEnum.ShiftHistory:
                    case ActionPadActionEnum.ReportsOperationsWithRestrictions:
                    case ActionPadActionEnum.CoderMainentance:
                    case ActionPadActionEnum.DoMoneyTransferTransaction:
                    case ActionPadActionEnum.DoMoneyTakeTransaction:
                    case ActionPadActionEnum.GetOperationFromWristband:
                    case ActionPadActionEnum.GetOperationFromRFID:
                    case ActionPadActionEnum.GetOperationFromBarcode:
                    case ActionPadActionEnum.SelectB2CCustomerCategoryAndPriceCategoryFromReadedDataCarrier:
                    case ActionPadActionEnum.SelectB2CCustomerCategoryAndPriceCategoryFromReadInTransitDataCarrier:
                    case ActionPadActionEnum.RecycleInSeries:
                    case ActionPadActionEnum.RecycleDataCarriers:
                        {
                            // Every stateless button here returns true once it passes the
                            // pad-enabled and issuing guards at the top of the method.
                            return true;
                        }
                    case ActionPadActionEnum.ServicePriceCategory:
                        {
                            // The service price category, service group and service price buttons,
                            // each in its own case, are likewise always enabled after the top
                            // guards.
                            return true;
                        }
                    case ActionPadActionEnum.ServiceGroup:
                        {
                            return true;
                        }
                    case ActionPadActionEnum.ServicePrice:
                        {
                            return true;
                        }
                    default:
                        {
                            // Any action value not listed above stays disabled, including enum
                            // members added later, until a case is written for them.
                            return false;
                        }
                }
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    // Exit tracing mirrors the entry trace, with the same flag and the same
                    // action-name argument.
                    TraceHelper.TraceMethodLeft(MethodInfo.GetCurrentMethod(), actionInfo != null ? ((ActionPadActionEnum)actionInfo.Action).ToString() : string.Empty);
                }
            }
        }

        #endregion Action state
    }
}
