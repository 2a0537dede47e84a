/*
 * Moves the cash desk's current selections into _currentContext, running service-side validation
 * and fallbacks for each. The order-payment overload loads the payment's B2C and B2B customers and
 * checks them. It then opens a persistence bracket to update the shift, and on success marks the
 * transaction as ended and starts ticket issuing. The B2B and B2C overloads update the cached
 * customer fields, and can restart the category chain: catalog, then price category, then product
 * category, then validity category, then consumer category, then an optional
 * UpdateProductFromCategories. Each link validates its value, falls back to the preferred value,
 * then to the first listed value, then to null, and then passes on to the next link using that
 * link's cached field.
 */
using System.ComponentModel;
using System.Drawing.Design;
using System.Resources;
using System.Security.Cryptography;
using System.Windows.Forms;
using Torvozo.Application;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.ConfiguratorApplication;
using Torvozo.Internationalization;
using TorvoZo.Windows.Forms;
using Torvozo.Services;
using Torvozo.Helpers;

namespace Torvozo.CashDeskApplication
{
    internal partial class CashDeskWindowManager :
        CashDeskPresentationLayer.CashDeskWindowManager
    {
        #region Private methods

        /// <summary>
        /// Returns false when the B2B customer is required but missing, when B2B validation fails,
        /// or when persistence or the shift update fails. It returns true otherwise, including when
        /// orderPayment is null, in which case only the cursor is touched. The cursor is put back
        /// on every return path.
        /// </summary>
        private bool SetCurrent(OrderPaymentView orderPayment)
        {
            // The previous cursor is kept so that each early return and the final return can
            // restore it after the service calls.
            System.Windows.Forms.Cursor oldCursor = Cursor;
            Cursor = Cursors.WaitCursor;

            if (orderPayment != null)
            {
                B2CCustomerServiceManager.MyInstance.GetB2CCustomerShortView(_currentContext.Login, orderPayment.B2CCustomerId);
                // The short view is fetched before persistence so that its ShortName can label
                // both the shift-update message and the end-of-transaction label. A null view
                // gives an empty name.
                ShortView orderPaymentShortView = OrderServiceManager.MyInstance.GetOrderPaymentShortView(_currentContext.Login, orderPayment.Id);
                // A null result skips the whole B2B block. Execution goes straight to setting the
                // B2C customer and persisting, and no B2B customer is assigned.
                B2CCustomerView b2cCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, orderPayment.B2CCustomerId);

                if (b2cCustomer != null)
                {
                    B2BCustomerView b2bCustomer = null;
                    // A B2B id stored on the order payment takes precedence. Without one, the B2B
                    // id linked to the B2C customer is used.
                    if (!string.IsNullOrEmpty(orderPayment.B2BCustomerId))
                        b2bCustomer = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, orderPayment.B2BCustomerId);
                    else
                        b2bCustomer = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, b2cCustomer.B2BCustomerId);

                    if (b2bCustomer == null)
                    {
                        // No B2B customer was found, so the NewB2BCustomer right is queried. A
                        // true Value is turned here into a refusal carrying the
                        // B2BCustomerIsMandatory message. A null or false result lets the payment
                        // go on without a B2B customer.
                        ValidationView b2bFunVal = B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(_currentContext.Login,
                                                    _currentContext.Shift, _currentContext.Transaction, B2BCustomerFunctionEnum.NewB2BCustomer);

                        if (b2bFunVal != null && b2bFunVal.Value)
                        {
                            b2bFunVal = new ValidationView(false, FindMessage(LocalizationEnum.B2BCustomerIsMandatory));

                            Torvozo.Application.HelperClass.ShowValidationViewMessage(this, b2bFunVal);
                            Cursor = oldCursor;
                            return false;
                        }
                    }

                    if (b2bCustomer != null)
                    {
                        // The validation message is shown before the outcome is tested, so
                        // warnings appear even when the customer is accepted. Only a non-null view
                        // with Value false aborts the payment.
                        ValidationView valBusiness = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, b2bCustomer);
                        Torvozo.Application.HelperClass.ShowValidationViewMessage(this, valBusiness);
                        if (valBusiness != null && !valBusiness.Value)
                        {
                            Cursor = oldCursor;
                            return false;
                        }
                    }

                    // Passes true so that the B2B overload also recomputes invoice reports and
                    // restarts the category chain from the current catalog. b2bCustomer may be
                    // null here, which clears the transaction's B2B customer unless nothing
                    // changes.
                    SetCurrent(b2bCustomer, _currentContext, true);
                }

                // The B2C customer is fetched again by id and sent through the B2C overload, which
                // may refuse it after validation. This runs outside the preceding block, so it
                // also runs when the first fetch returned null.
                SetCurrent(B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, orderPayment.B2CCustomerId));

                // Opens the persistence bracket that EndPersistence closes further down. A null
                // validation view counts as success, so result is false only for an explicit Value
                // false.
                ValidationView valTrans = TransactionServiceManager.MyInstance.BeginPersistence(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, valTrans);
                bool result = (valTrans == null) || valTrans.Value;

                if (result)
                {
                    // The shift is updated only when BeginPersistence succeeded. Its message is
                    // prefixed with the localized end label, a colon, a space and the payment's
                    // short name.
                    ValidationView updateShiftFromOrderPayment = OrderServiceManager.MyInstance.UpdateShiftFromOrderPayment(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, orderPayment);
                    string msg = FindMessage(LocalizationEnum.OrderPaymentEndLabel) + LocalizedText.Colon + " " + (orderPaymentShortView != null ? orderPaymentShortView.ShortName : string.Empty);
                    Torvozo.Application.HelperClass.ShowValidationViewMessage(this, updateShiftFromOrderPayment, msg);
                    result = result && ((updateShiftFromOrderPayment == null) || updateShiftFromOrderPayment.Value);
                }

                // EndPersistence is called whether or not the earlier steps succeeded, so the
                // bracket is always closed. It receives the combined flag, and its own outcome is
                // ANDed into result.
                valTrans = TransactionServiceManager.MyInstance.EndPersistence(result);
                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, valTrans);
                result = result && ((valTrans == null) || valTrans.Value);

                // Raised on both outcomes, because the B2B customer may already have been changed
                // by the B2B overload call above.
                OnPropertyChanged(new PropertyChangedEventArgs("B2BCustomerInfo"));

                if (!result)
                {
                    // On failure the B2C and then the B2B context data are reset from preferred
                    // data. This replaces the customers assigned earlier in this method.
                    UpdateContextWithPreferredData(PreferredDataEnum.B2CCustomer);
                    UpdateContextWithPreferredData(PreferredDataEnum.B2BCustomer);
                    Cursor = oldCursor;
                    return false;
                }
                else
                {
                    if (result)
                    {
                        // For example, customer "A" and short name "P" give " - A - <label> (P)".
                        // When b2cCustomer is null the first assignment is skipped, and the second
                        // part is appended to the field's current value.
                        if (b2cCustomer != null)
                            _endOrderTransactionLabel = " - " + b2cCustomer.StringRepresentation;
                        _endOrderTransactionLabel += " - " + FindMessage(LocalizationEnum.OrderPaymentEndLabel) + " (" + (orderPaymentShortView != null ? orderPaymentShortView.ShortName : string.Empty) + ")";
                    }

                    // The end flag and _lastTransaction are set from the just-persisted
                    // transaction before the operations list is refreshed.
                    _showTransactionEnd = true;
                    _lastTransaction = _currentContext.Transaction;
                    UpdateOperationsToShowWithTransactionData();

                    // Clears the B2C customer after the payment. The B2C overload returns early if
                    // no B2C id is set on the product operation; otherwise it empties it and
                    // reloads the data carrier mode.
                    SetCurrent(null as B2CCustomerView);

                    // Ticket issuing is started for the current context, and only afterwards is
                    // _waitIssuingDoneNewTransaction raised.
                    IssuingManager.StartTransactionTicketsIssuing(_currentContext, false);
                    _waitIssuingDoneNewTransaction = true;
                }
            }

            Cursor = oldCursor;
            return true;
        }

        /// <summary>
        /// Sets the transaction's B2B customer through the service and keeps _b2bCustomer in step
        /// with the id the transaction ends up holding. The withOtherDimensionsUpdate flag adds the
        /// invoice and category recalculation.
        /// </summary>
        private void SetCurrent(B2BCustomerView b2bCustomer, Context context, bool withOtherDimensionsUpdate)
        {
            // Returns early when nothing changes. That is either when all three of argument,
            // cached field and transaction id are empty, or when the argument's id equals both the
            // cached id and the transaction id. For example, "B1"/"B1"/"B1" returns, while
            // "B1"/"B1"/"B2" carries on.
            if ((b2bCustomer == null && _b2bCustomer == null && string.IsNullOrEmpty(context.Transaction.B2BCustomerId)) ||
                (b2bCustomer != null && !string.IsNullOrEmpty(b2bCustomer.Id) &&
                    _b2bCustomer != null && b2bCustomer.Id == _b2bCustomer.Id && b2bCustomer.Id == context.Transaction.B2BCustomerId)) return;

            // Assigned before the service call so that the field and the argument agree while
            // SetTransactionB2BCustomer runs. It is overwritten right after from the transaction's
            // id.
            _b2bCustomer = b2bCustomer;

            B2BCustomerServiceManager.MyInstance.SetTransactionB2BCustomer(context.Login, context.Shift, context.Transaction,
                context.ProductOperation, _b2bCustomer);

            // The cached field is rebuilt from the transaction rather than kept from the argument.
            // After the service call it therefore mirrors whatever B2B id the transaction holds,
            // including an empty one.
            if (context.Transaction.B2BCustomerId == null ||
                context.Transaction.B2BCustomerId == string.Empty)
            {
                _b2bCustomer = null;
            }
            else
            {
                _b2bCustomer =
                    B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login,
                                                                        context.Transaction.B2BCustomerId);
            }

            OnPropertyChanged(new PropertyChangedEventArgs("B2BCustomerInfo"));
            // Property and voucher refresh run on every path that gets past the early return,
            // before the optional recalculation.
            UpdateCurrentOperationOrderVoucher();

            if (withOtherDimensionsUpdate)
            {
                // Invoice reports are recomputed for the changed customer, and invoice on demand
                // is switched off.
                _invoiceReports = TransactionServiceManager.MyInstance.GetInvoiceReportsForEndTransaction(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
                _invoiceOnDemand = false;

                // The flag makes the price category overload replace the current price category
                // with the preferred one. The catalog call then starts the whole category chain
                // with an operation update at the end.
                ChangePriceCategoryForFlexible = true;
                SetCurrent(_catalog, true);
            }
        }

        /// <summary>
        /// Sets the operation's B2C customer after B2B compatibility and B2C validation. It then
        /// reconciles the B2B customer, the price category and the preferred family. Refusals leave
        /// the selection as it was, except for the validation-failure path further down.
        /// </summary>
        private void SetCurrent(B2CCustomerView b2cCustomer)
        {
            // Returns early when there is no change. That is a null argument with no B2C id set,
            // or an argument whose non-empty id equals the one already on the product operation.
            if ((b2cCustomer == null && string.IsNullOrEmpty(_currentContext.ProductOperation.B2CCustomerId)) ||
                (b2cCustomer != null && !string.IsNullOrEmpty(b2cCustomer.Id) && b2cCustomer.Id == _currentContext.ProductOperation.B2CCustomerId)) return;

            bool updatePriceCategory = false;

            if (b2cCustomer != null && !string.IsNullOrEmpty(b2cCustomer.Id))
            {
                // With B2B handling off, a customer linked to a B2B id other than the
                // transaction's is refused with a warning box. For example, customer B2B "B7"
                // against transaction "B3" is refused. A customer with no B2B id passes this
                // check.
                if (!_b2bEnabled)
                {
                    if (!string.IsNullOrEmpty(b2cCustomer.B2BCustomerId) &&
                        b2cCustomer.B2BCustomerId != _currentContext.Transaction.B2BCustomerId)
                    {
                        base.OnStandardMessageBoxRequired(
                            new TorvoZo.Windows.Forms.StandardMessageBoxEventArgs(
                                FindMessage(LocalizationEnum.B2BCustomersAreNotCompatible),
                                ApplicationServiceManager.MyInstance.GetApplicationTitle(),
                                StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Warning));
                        return;
                    }
                }
                else
                {
                    // With B2B handling on, the customer's linked B2B customer is only validated
                    // here, and a failure shows its message and returns. On success the B2B
                    // customer is not set here; that happens below from the GetB2BCustomers list.
                    if (!string.IsNullOrEmpty(b2cCustomer.B2BCustomerId))
                    {
                        B2BCustomerView b2bCustomer =
                            B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login,
                                                                                b2cCustomer.B2BCustomerId);

                        ValidationView valBusiness =
                            B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(_currentContext.Login,
                                                                                     _currentContext.Shift,
                                                                                     _currentContext.Transaction,
                                                                                     _currentContext.ProductOperation,
                                                                                     b2bCustomer);

                        if (valBusiness != null && !valBusiness.Value)
                        {
                            Torvozo.Application.HelperClass.ShowValidationViewMessage(this, valBusiness);
                            return;
                        }
                    }
                }

                // The B2C validation message is shown whatever the result. A null view or Value
                // true accepts the customer.
                ValidationView valB2C =
                    B2CCustomerServiceManager.MyInstance.ValidateB2CCustomer(_currentContext.Login,
                                                                             _currentContext.Shift,
                                                                             _currentContext.Transaction,
                                                                             _currentContext.ProductOperation,
                                                                             b2cCustomer);
                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, valB2C);

                if (valB2C == null || valB2C.Value)
                {
                    // The cached customer and the operation's id are updated together.
                    // updatePriceCategory makes the action pad refresh at the end.
                    _b2cCustomer = b2cCustomer;
                    _currentContext.ProductOperation.B2CCustomerId = _b2cCustomer.Id;
                    updatePriceCategory = true;

                    OnPropertyChanged(
                        new PropertyChangedEventArgs("CurrentOperationData4thLine"));

                    // An empty or null candidate list clears the B2B customer. A single candidate
                    // is assigned only when its id equals the new customer's B2B id. Several
                    // candidates, or one that does not match, leave the current B2B customer
                    // untouched.
                    B2BCustomerView[] b2bCustomers =
                        B2BCustomerServiceManager.MyInstance.GetB2BCustomers(_currentContext.Login,
                                                                             _currentContext.Shift,
                                                                             _currentContext.Transaction,
                                                                             _currentContext.ProductOperation);

                    if ((b2bCustomers == null) ||
                        (b2bCustomers.Length == 0))
                    {
                        SetCurrent(null as B2BCustomerView, _currentContext, true);
                    }
                    else if ((b2bCustomers != null) &&
                        (b2bCustomers.Length == 1) &&
                        (b2bCustomers[0] != null) &&
                        (_b2cCustomer.B2BCustomerId == b2bCustomers[0].Id))
                    {
                        SetCurrent(b2bCustomers[0], _currentContext, true);
                    }

                    // The current price category is revalidated against the new customer. When it
                    // is refused, a non-empty list reloads only the preferred price category,
                    // while a null list also reloads the data carrier mode. An empty non-null list
                    // reloads nothing, but the product is still updated from the categories.
                    ValidationView validatePriceCategory = ProductOperationServiceManager.MyInstance.ValidatePriceCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _priceCategory);

                    if (validatePriceCategory != null && !validatePriceCategory.Value)
                    {
                        PriceCategoryView[] pcs = ProductOperationServiceManager.MyInstance.GetPriceCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                        if (pcs != null && pcs.Length > 0)
                            UpdateContextWithPreferredData(PreferredDataEnum.PriceCategory);
                        else if (pcs == null)
                            UpdateContextWithPreferredData(PreferredDataEnum.PriceCategory | PreferredDataEnum.DataCarrierMode);

                        UpdateProductFromCategories();
                    }
                }
                else
                {
                    // Validation refused the customer, so the method calls itself with null. That
                    // clears a customer already on the operation, or returns at once if none is
                    // set. Afterwards this call goes on to the family step with whatever
                    // _b2cCustomer now holds.
                    SetCurrent(null as B2CCustomerView);
                }
            }
            else if (!string.IsNullOrEmpty(_currentContext.ProductOperation.B2CCustomerId))
            {
                _b2cCustomer = null;
                _currentContext.ProductOperation.B2CCustomerId = string.Empty;
                updatePriceCategory = true;

                OnPropertyChanged(
                    new PropertyChangedEventArgs("CurrentOperationData4thLine"));

                // The data carrier mode is reloaded first. The price category is then checked, and
                // replaced by the preferred one only when it is refused.
                UpdateContextWithPreferredData(PreferredDataEnum.DataCarrierMode);
                ValidationView validatePriceCategory = ProductOperationServiceManager.MyInstance.ValidatePriceCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _priceCategory);

                if (validatePriceCategory != null && !validatePriceCategory.Value)
                {
                    UpdateContextWithPreferredData(PreferredDataEnum.PriceCategory);
                    UpdateProductFromCategories();
                }
            }

            // Runs on every path that passed the early return, including refusals, for the current
            // _b2cCustomer, which may be null. The preferred family is read and written back
            // through SetPreferredFamily.
            FamilyView b2cPreferredFamily =
                B2CCustomerServiceManager.MyInstance.GetPreferredFamily(_currentContext.Login, _b2cCustomer);

            ValidationView valFam =
                B2CCustomerServiceManager.MyInstance.SetPreferredFamily(_currentContext.Login, _b2cCustomer,
                                                                        b2cPreferredFamily != null ? b2cPreferredFamily.Id : null);
            Torvozo.Application.HelperClass.ShowValidationViewMessage(this, valFam);

            if (_b2cCustomer != null)
            {
                // When the cached customer's FamilyId differs from the preferred family id, the
                // customer is reloaded by id so that the cached view is read afresh after
                // SetPreferredFamily.
                if (_b2cCustomer.FamilyId != (b2cPreferredFamily != null ? b2cPreferredFamily.Id : null))
                {
                    _b2cCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(
                            _currentContext.Login, _b2cCustomer.Id);
                }
            }

            // The current operation is always refreshed. The action pad is refreshed only when the
            // customer was actually set or cleared.
            UpdateCurrentOperation();

            if (updatePriceCategory)
            {
                UpdateActionPad();
            }
        }

        /// <summary>
        /// This is the first link of the category chain. It stores the catalog and writes its id,
        /// or an empty string, to the operation. If validation fails it tries the preferred
        /// catalog, then the first listed catalog, then null, re-entering itself with the
        /// replacement; it then continues to the price category.
        /// </summary>
        private void SetCurrent(CatalogView catalog, bool withCurrentOperationUpdate)
        {
            _catalog = catalog;
            // The id is written before ValidateCatalog, which receives ProductOperation together
            // with the candidate, so both carry the same catalog.
            _currentContext.ProductOperation.CatalogId = (_catalog != null && !string.IsNullOrEmpty(_catalog.Id) ? _catalog.Id : string.Empty);

            if (_catalog != null)
            {
                ValidationView ret = ProductOperationServiceManager.MyInstance.ValidateCatalog(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _catalog);
                if (ret != null && !ret.Value)
                {
                    // For example, C1 is refused, preferred C2 is refused, and the list [C3, C4]
                    // gives C3. If C3 validates, the method re-enters with C3. Otherwise it
                    // re-enters with null, which clears the id and moves on. Only the first list
                    // entry is ever tried.
                    CatalogView preferredCatalog = ProductOperationServiceManager.MyInstance.GetPreferredCatalog(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    _currentContext.ProductOperation.CatalogId = (preferredCatalog != null && !string.IsNullOrEmpty(preferredCatalog.Id) ? preferredCatalog.Id : string.Empty);
                    ret = ProductOperationServiceManager.MyInstance.ValidateCatalog(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, preferredCatalog);

                    if (ret != null && !ret.Value)
                    {
                        CatalogView[] catalogs = ProductOperationServiceManager.MyInstance.GetCatalogs(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                        if (catalogs != null && catalogs.Length > 0)
                        {
                            _currentContext.ProductOperation.CatalogId = (catalogs[0] != null && !string.IsNullOrEmpty(catalogs[0].Id) ? catalogs[0].Id : string.Empty);
                            ret = ProductOperationServiceManager.MyInstance.ValidateCatalog(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, catalogs[0]);
                            if (ret == null || ret.Value)
                            {
                                // Each fallback branch returns right after re-entering. The chain
                                // therefore continues from the innermost call only, and
                                // UpdateProductFromCategories runs once per chain.
                                SetCurrent(catalogs[0], withCurrentOperationUpdate);
                                return;
                            }
                        }

                        SetCurrent(null as CatalogView, withCurrentOperationUpdate);
                        return;
                    }
                    else
                    {
                        SetCurrent(preferredCatalog, withCurrentOperationUpdate);
                        return;
                    }
                }
            }

            // Once the catalog is settled, the chain continues with the cached price category. A
            // catalog change therefore revalidates every later category.
            SetCurrent(_priceCategory, withCurrentOperationUpdate);
        }

        /// <summary>
        /// This is the price category link. It follows the same validate, preferred, first listed,
        /// null fallback as the catalog, and then continues to the product category.
        /// </summary>
        private void SetCurrent(PriceCategoryView priceCategory, bool withCurrentOperationUpdate)
        {
            // When ChangePriceCategoryForFlexible is set, the argument is ignored and the
            // preferred price category is used. The flag is cleared before any re-entry, so nested
            // calls keep the value they are given.
            if (ChangePriceCategoryForFlexible)
            {
                _priceCategory = ProductOperationServiceManager.MyInstance.GetPreferredPriceCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                ChangePriceCategoryForFlexible = false;
            }
            else
                _priceCategory = priceCategory;

            // An empty string is stored when the category is null or has an empty Id. Validation
            // below is skipped only when the category itself is null.
            _currentContext.ProductOperation.PriceCategoryId = (_priceCategory != null && !string.IsNullOrEmpty(_priceCategory.Id) ? _priceCategory.Id : string.Empty);

            if (_priceCategory != null)
            {
                ValidationView ret = ProductOperationServiceManager.MyInstance.ValidatePriceCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _priceCategory);
                if (ret != null && !ret.Value)
                {
                    PriceCategoryView preferredPriceCategory = ProductOperationServiceManager.MyInstance.GetPreferredPriceCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    _currentContext.ProductOperation.PriceCategoryId = (preferredPriceCategory != null && !string.IsNullOrEmpty(preferredPriceCategory.Id) ? preferredPriceCategory.Id : string.Empty);
                    ret = ProductOperationServiceManager.MyInstance.ValidatePriceCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, preferredPriceCategory);

                    if (ret != null && !ret.Value)
                    {
                        PriceCategoryView[] priceCategories = ProductOperationServiceManager.MyInstance.GetPriceCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                        if (priceCategories != null && priceCategories.Length > 0)
                        {
                            _currentContext.ProductOperation.PriceCategoryId = (priceCategories[0] != null && !string.IsNullOrEmpty(priceCategories[0].Id) ? priceCategories[0].Id : string.Empty);
                            ret = ProductOperationServiceManager.MyInstance.ValidatePriceCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, priceCategories[0]);
                            if (ret == null || ret.Value)
                            {
                                // The first listed price category passed validation, so the method
                                // re-enters with it. That entry validates it again before moving
                                // on to the product category.
                                SetCurrent(priceCategories[0], withCurrentOperationUpdate);
                                return;
                            }
                        }

                        SetCurrent(null as PriceCategoryView, withCurrentOperationUpdate);
                        return;
                    }
                    else
                    {
                        SetCurrent(preferredPriceCategory, withCurrentOperationUpdate);
                        return;
                    }
                }
            }

            // With the price category settled, the chain continues with the cached product
            // category.
            SetCurrent(_productCategory, withCurrentOperationUpdate);
        }

        /// <summary>
        /// This is the product category link. It uses the same fallback sequence as the catalog,
        /// written to ProductCategoryId, and then moves to the validity category.
        /// </summary>
        private void SetCurrent(ProductCategoryView productCategory, bool withCurrentOperationUpdate)
        {
            _productCategory = productCategory;
            _currentContext.ProductOperation.ProductCategoryId = (_productCategory != null && !string.IsNullOrEmpty(_productCategory.Id) ? _productCategory.Id : string.Empty);

            if (_productCategory != null)
            {
                ValidationView validateProductCategory = ProductOperationServiceManager.MyInstance.ValidateProductCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _productCategory);
                if (validateProductCategory != null && !validateProductCategory.Value)
                {
                    ProductCategoryView preferredProductCategory = ProductOperationServiceManager.MyInstance.GetPreferredProductCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    _currentContext.ProductOperation.ProductCategoryId = (preferredProductCategory != null && !string.IsNullOrEmpty(preferredProductCategory.Id) ? preferredProductCategory.Id : string.Empty);
                    validateProductCategory = ProductOperationServiceManager.MyInstance.ValidateProductCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, preferredProductCategory);

                    if (validateProductCategory != null && !validateProductCategory.Value)
                    {
                        // Both the given and the preferred product category were refused. Only
                        // element 0 of the list is checked, and a null element writes an empty id.
                        ProductCategoryView[] productCategories = ProductOperationServiceManager.MyInstance.GetProductCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                        if (productCategories != null && productCategories.Length > 0)
                        {
                            _currentContext.ProductOperation.ProductCategoryId = (productCategories[0] != null && !string.IsNullOrEmpty(productCategories[0].Id) ? productCategories[0].Id : string.Empty);
                            validateProductCategory = ProductOperationServiceManager.MyInstance.ValidateProductCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, productCategories[0]);
                            if (validateProductCategory == null || validateProductCategory.Value)
                            {
                                SetCurrent(productCategories[0], withCurrentOperationUpdate);
                                return;
                            }
                        }

                        // A null product category skips validation and ends the fallback.
                        SetCurrent(null as ProductCategoryView, withCurrentOperationUpdate);
                        return;
                    }
                    else
                    {
                        SetCurrent(preferredProductCategory, withCurrentOperationUpdate);
                        return;
                    }
                }
            }

            // The chain continues with the cached validity category.
            SetCurrent(_validityCategory, withCurrentOperationUpdate);
        }

        /// <summary>
        /// This is the validity category link. It uses the same fallback sequence, written to
        /// ValidityCategoryId, and then moves to the consumer category.
        /// </summary>
        private void SetCurrent(ValidityCategoryView validityCategory, bool withCurrentOperationUpdate)
        {
            _validityCategory = validityCategory;
            _currentContext.ProductOperation.ValidityCategoryId = (_validityCategory != null && !string.IsNullOrEmpty(_validityCategory.Id) ? _validityCategory.Id : string.Empty);

            if (_validityCategory != null)
            {
                ValidationView validateValidityCategory = ProductOperationServiceManager.MyInstance.ValidateValidityCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _validityCategory);
                if (validateValidityCategory != null && !validateValidityCategory.Value)
                {
                    ValidityCategoryView preferredValidityCategory = ProductOperationServiceManager.MyInstance.GetPreferredValidityCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    _currentContext.ProductOperation.ValidityCategoryId = (preferredValidityCategory != null && !string.IsNullOrEmpty(preferredValidityCategory.Id) ? preferredValidityCategory.Id : string.Empty);
                    validateValidityCategory = ProductOperationServiceManager.MyInstance.ValidateValidityCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, preferredValidityCategory);

                    if (validateValidityCategory != null && !validateValidityCategory.Value)
                    {
                        // Both the given and the preferred validity category were refused, so the
                        // first listed one is tried. A null or empty list drops through to null.
                        ValidityCategoryView[] validityCategories = ProductOperationServiceManager.MyInstance.GetValidityCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                        if (validityCategories != null && validityCategories.Length > 0)
                        {
                            _currentContext.ProductOperation.ValidityCategoryId = (validityCategories[0] != null && !string.IsNullOrEmpty(validityCategories[0].Id) ? validityCategories[0].Id : string.Empty);
                            validateValidityCategory = ProductOperationServiceManager.MyInstance.ValidateValidityCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, validityCategories[0]);
                            if (validateValidityCategory == null || validateValidityCategory.Value)
                            {
                                SetCurrent(validityCategories[0], withCurrentOperationUpdate);
                                return;
                            }
                        }

                        SetCurrent(null as ValidityCategoryView, withCurrentOperationUpdate);
                        return;
                    }
                    else
                    {
                        SetCurrent(preferredValidityCategory, withCurrentOperationUpdate);
                        return;
                    }
                }
            }

            // The chain continues with the cached consumer category, which is the last link.
            SetCurrent(_consumerCategory, withCurrentOperationUpdate);
        }

        /// <summary>
        /// This is the consumer category link and the end of the chain. It uses the same fallback
        /// sequence, written to ConsumerCategoryId, and then optionally rebuilds the product.
        /// </summary>
        private void SetCurrent(ConsumerCategoryView consumerCategory, bool withCurrentOperationUpdate)
        {
            _consumerCategory = consumerCategory;
            _currentContext.ProductOperation.ConsumerCategoryId = (_consumerCategory != null && !string.IsNullOrEmpty(_consumerCategory.Id) ? _consumerCategory.Id : string.Empty);

            if (_consumerCategory != null)
            {
                ValidationView validateConsumerCategory = ProductOperationServiceManager.MyInstance.ValidateConsumerCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _consumerCategory);
                if (validateConsumerCategory != null && !validateConsumerCategory.Value)
                {
                    ConsumerCategoryView preferredConsumerCategory = ProductOperationServiceManager.MyInstance.GetPreferredConsumerCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    _currentContext.ProductOperation.ConsumerCategoryId = (preferredConsumerCategory != null && !string.IsNullOrEmpty(preferredConsumerCategory.Id) ? preferredConsumerCategory.Id : string.Empty);
                    validateConsumerCategory = ProductOperationServiceManager.MyInstance.ValidateConsumerCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, preferredConsumerCategory);

                    if (validateConsumerCategory != null && !validateConsumerCategory.Value)
                    {
                        // Both the given and the preferred consumer category were refused. Only
                        // the first listed entry is tried before falling back to null.
                        ConsumerCategoryView[] consumerCategories = ProductOperationServiceManager.MyInstance.GetConsumerCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                        if (consumerCategories != null && consumerCategories.Length > 0)
                        {
                            _currentContext.ProductOperation.ConsumerCategoryId = (consumerCategories[0] != null && !string.IsNullOrEmpty(consumerCategories[0].Id) ? consumerCategories[0].Id : string.Empty);
                            validateConsumerCategory = ProductOperationServiceManager.MyInstance.ValidateConsumerCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, consumerCategories[0]);
                            if (validateConsumerCategory == null || validateConsumerCategory.Value)
                            {
                                SetCurrent(consumerCategories[0], withCurrentOperationUpdate);
                                return;
                            }
                        }

                        SetCurrent(null as ConsumerCategoryView, withCurrentOperationUpdate);
                        return;
                    }
                    else
                    {
                        SetCurrent(preferredConsumerCategory, withCurrentOperationUpdate);
                        return;
                    }
                }
            }

            // Only the outermost pass that reaches this point calls UpdateProductFromCategories,
            // and only when the chain was started with withCurrentOperationUpdate true. The calls
            // from the B2B overload pass true.
            if (withCurrentOperationUpdate)
            {
                UpdateProductFromCategories();
            }
        }
        #endregion
    }
}
