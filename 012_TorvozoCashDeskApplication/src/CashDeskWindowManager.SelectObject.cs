/*
 * Handles a selection or deselection made on the action pad for one kind of sale object: B2B or
 * B2C customer, catalog, price, product, validity or consumer category, or product. Each case
 * follows the same path. It looks up the first reference id through the matching service manager
 * and validates the object against the login, shift, transaction and product operation held in
 * _currentContext. It shows the validation result, falls back to the previously held object when
 * the new one is rejected, and then stores the result with SetCurrent and records its id with
 * SetLastSelectedId. The B2C case also applies a captured card inside a persistence bracket, and
 * the product and validity category cases relax other category filters when no products remain.
 */
namespace Torvozo.CashDeskApplication
{
    using System;
    using System.Resources;
    using System.Windows.Forms;
    using System.Drawing.Imaging;
    using System.ComponentModel;

    using TorvoZo.Windows.Forms;
    using Torvozo.ConfiguratorApplication;
    using Torvozo.CRMApplication;
    using Torvozo.Application;
    using Torvozo.PresentationLayer;
    using Torvozo.CashDeskPresentationLayer;
    using Torvozo.CashDeskServices;
    using Torvozo.Services;

using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

    internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
    {
        #region Private methods

        /// <summary>
        /// Resolves actionInfo into a view object, validates it, and writes the outcome back into
        /// the window manager's state. Only ReferenceIds[0] is read; any later entries are ignored.
        /// An action value that matches no case only toggles the cursor and leaves all state
        /// unchanged.
        /// </summary>
        private void SelectObject(ActionInfoView actionInfo)
        {
            // Without an id there is nothing to look up, and without a context there is no login,
            // shift or transaction to validate against. Returning here also leaves the cursor
            // unchanged.
            if (actionInfo.ReferenceIds == null ||
                actionInfo.ReferenceIds.Length == 0 ||
                _currentContext == null)
            {
                return;
            };

            // The wait cursor covers every service round trip in the switch and is set back to the
            // default after it.
            Cursor = Cursors.WaitCursor;
            switch (actionInfo.Action)
            {
                // Selection/deselection of a B2B customer
                case ActionPadActionEnum.B2BCustomer:
                    {
                        // Starting from null makes the literal "$NONE$" a deselection. The lookup
                        // is skipped, so null flows into SetCurrent and an empty id is recorded.
                        B2BCustomerView b2bCustomer = null;
                        if (actionInfo.ReferenceIds[0] != "$NONE$")
                            b2bCustomer = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(_currentContext.Login, actionInfo.ReferenceIds[0]);

                        // The lookup may also return null for an id it cannot resolve. That case
                        // is handled like "$NONE$" and skips validation.
                        if (b2bCustomer != null)
                        {
                            // Validation sees the candidate together with the whole current sale
                            // context, so the same customer can pass in one transaction and fail
                            // in another.
                            ValidationView validation = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction,
                                _currentContext.ProductOperation, b2bCustomer);
                            // The message is shown before the result is acted on, so the user sees
                            // why a selection was rejected even when an earlier customer is
                            // restored.
                            HelperClass.ShowValidationViewMessage(this, validation);
                            // A null validation counts as accepted here; only an explicit false
                            // value rejects. On rejection, an earlier customer with a different id
                            // is kept. Example: held "A", chosen "B" rejected, so "A" stays. If
                            // nothing was held, or the rejected id equals the held one, the
                            // selection is cleared to null.
                            if ((validation != null) && (!validation.Value))
                            {
                                // Check if the last customer is still the current customer
                                if ((_b2bCustomer != null) && (b2bCustomer.Id != _b2bCustomer.Id))
                                    b2bCustomer = _b2bCustomer;
                                else // The validation was not valid anyway
                                    b2bCustomer = null;
                            }
                        }

                        // Update context, put the last customer
                        SetCurrent(b2bCustomer, _currentContext, true);
                        // The recorded id is the one actually kept, not the one requested. After
                        // the fallback above it may be the earlier customer's id, and it is
                        // String.Empty when nothing is selected.
                        SetLastSelectedId(actionInfo, ((b2bCustomer != null) && (!String.IsNullOrEmpty(b2bCustomer.Id)))
                            ? b2bCustomer.Id
                            : String.Empty);
                    }
                    break;
                // Selection of a B2C customer
                case ActionPadActionEnum.B2CCustomer:
                    {
                        // Same lookup and fallback as the B2B case. Unlike that case, the customer
                        // then drives a data-carrier update when a card has been captured.
                        B2CCustomerView b2cCustomer = null;
                        if (actionInfo.ReferenceIds[0] != "$NONE$")
                            b2cCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(_currentContext.Login, actionInfo.ReferenceIds[0]);

                        // A null from the lookup skips both validation and the card block below,
                        // because that block needs a non-null customer.
                        if (b2cCustomer != null)
                        {
                            ValidationView validation = B2CCustomerServiceManager.MyInstance.ValidateB2CCustomer(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction,
                                _currentContext.ProductOperation, b2cCustomer);
                            HelperClass.ShowValidationViewMessage(this, validation);
                            if ((validation != null) && (!validation.Value))
                            {
                                // Check if the last customer is still the current customer
                                if ((_b2cCustomer != null) && (b2cCustomer.Id != _b2cCustomer.Id))
                                    b2cCustomer = _b2cCustomer;
                                else // The validation was not valid anyway
                                    b2cCustomer = null;
                            }
                        }

                        // Exec logic
                        if (!String.IsNullOrEmpty(_capturedCardId) && (b2cCustomer != null))
                        {
                            // Create DataCarrierView and persist
                            DataCarrierView dataCarrier = new DataCarrierView(_capturedCardId, String.Empty);

                            // -> BeginPersistence
                            ValidationView validation = TransactionServiceManager.MyInstance.BeginPersistence(_currentContext.Login, _currentContext.Shift,
                                _currentContext.Transaction);
                            // The transaction and product operation updates below run only between
                            // BeginPersistence and EndPersistence. A null or true result from
                            // BeginPersistence lets the transaction update run.
                            HelperClass.ShowValidationViewMessage(this, validation);
                            // If BeginPersistence is rejected, validation stays false. That skips
                            // this block and the product operation block too, and EndPersistence
                            // is then told the bracket failed.
                            if ((validation == null) || (validation.Value))
                            {
                                // -> Set values from DataCarrier
                                validation = DataCarrierServiceManager.MyInstance.UpdateTransactionFromDataCarrier(_currentContext.Login, _currentContext.Shift,
                                    _currentContext.Transaction, _currentContext.ProductOperation, dataCarrier);
                                // The property change for TransactionImage is raised whatever this
                                // update returned, since it runs inside the same block right after
                                // the message.
                                HelperClass.ShowValidationViewMessage(this, validation);

                                // -> OnPropertyChanged
                                this.OnPropertyChanged(new PropertyChangedEventArgs("TransactionImage"));

                                // -> Translate DataCarrierId (From DataCarrier ID TO Data Carrier view for context)
                                if (!String.IsNullOrEmpty(_currentContext.Transaction.DataCarrierId) &&
                                    (_currentContext.Transaction.DataCarrierId == dataCarrier.Id))
                                    DataCarrierServiceManager.MyInstance.TranslateDataCarrierId(_currentContext.Login, _currentContext.Shift,
                                        _currentContext.Transaction, _currentContext.ProductOperation,
                                        _currentContext.Transaction.DataCarrierId);
                            }
                            // This reads the result of UpdateTransactionFromDataCarrier, or of
                            // BeginPersistence if that block was skipped. The product operation is
                            // only updated when the transaction step was not rejected.
                            if ((validation == null) || (validation.Value))
                            {
                                // -> Set values from DataCarrier
                                validation = DataCarrierServiceManager.MyInstance.UpdateProductOperationFromDataCarrier(_currentContext.Login, _currentContext.Shift,
                                    _currentContext.Transaction, _currentContext.ProductOperation, dataCarrier);
                                // DataCarrierId is translated only when the product operation now
                                // carries the id of the captured card. A product operation left
                                // with another carrier or none is not translated.
                                HelperClass.ShowValidationViewMessage(this, validation);

                                // -> Translate DataCarrierId (From DataCarrier ID TO Data Carrier view for context)
                                if (!String.IsNullOrEmpty(_currentContext.ProductOperation.DataCarrierId) &&
                                    (_currentContext.ProductOperation.DataCarrierId == dataCarrier.Id))
                                    DataCarrierServiceManager.MyInstance.TranslateDataCarrierId(_currentContext.Login, _currentContext.Shift,
                                        _currentContext.Transaction, _currentContext.ProductOperation,
                                        _currentContext.ProductOperation.DataCarrierId);
                            }

                            // -> EndPersistence
                            validation = TransactionServiceManager.MyInstance.EndPersistence((validation == null) || (validation.Value));
                            // EndPersistence gets true only when the last validation in the chain
                            // was null or true. Example: Begin true, transaction update false
                            // gives false here, and the product operation update is skipped.
                            HelperClass.ShowValidationViewMessage(this, validation);
                        }

                        // Update context, put the last customer
                        SetCurrent(b2cCustomer);
                        // This records the kept customer. SetCurrent above uses the
                        // single-argument overload, unlike the B2B case, which also passes the
                        // context and a flag.
                        SetLastSelectedId(actionInfo, ((b2cCustomer != null) && (!String.IsNullOrEmpty(b2cCustomer.Id)))
                            ? b2cCustomer.Id
                            : String.Empty);
                    }
                    break;
                // Selection/deselection of catalog
                case ActionPadActionEnum.Catalog:
                    {
                        // The catalog, price category and consumer category cases share the same
                        // shape: lookup, validate, fall back, then SetCurrent with true and record
                        // the id.
                        CatalogView catalog = null;
                        if (actionInfo.ReferenceIds[0] != "$NONE$")
                            catalog = ProductOperationServiceManager.MyInstance.GetCatalog(_currentContext.Login, actionInfo.ReferenceIds[0]);

                        // Validation runs only for a resolved catalog; "$NONE$" and unknown ids
                        // clear the selection directly.
                        if (catalog != null)
                        {
                            ValidationView validation = ProductOperationServiceManager.MyInstance.ValidateCatalog(_currentContext.Login, _currentContext.Shift,
                                _currentContext.Transaction, _currentContext.ProductOperation, catalog);
                            HelperClass.ShowValidationViewMessage(this, validation);
                            // A rejected catalog reverts to the held _catalog when its id differs.
                            // Otherwise the selection becomes null, so re-choosing a held catalog
                            // that now fails validation clears it.
                            if ((validation != null) && (!validation.Value))
                            {
                                // Check if the last selection is still the current selection
                                if ((_catalog != null) && (catalog.Id != _catalog.Id))
                                    catalog = _catalog;
                                else // The validation was not valid anyway
                                    catalog = null;
                            }
                        }

                        // Update context, put the last selection
                        SetCurrent(catalog, true);
                        // The id stored is the surviving catalog's, or String.Empty after a
                        // deselection or a rejection with no fallback.
                        SetLastSelectedId(actionInfo, ((catalog != null) && (!String.IsNullOrEmpty(catalog.Id)))
                            ? catalog.Id
                            : String.Empty);
                    }
                    break;
                // Selection/deselection of price category
                case ActionPadActionEnum.PriceCategory:
                    {
                        // Same flow as the catalog case, using the price category lookup and
                        // validation of ProductOperationServiceManager.
                        PriceCategoryView priceCategory = null;
                        if (actionInfo.ReferenceIds[0] != "$NONE$")
                            priceCategory = ProductOperationServiceManager.MyInstance.GetPriceCategory(_currentContext.Login, actionInfo.ReferenceIds[0]);

                        // Only a resolved price category is validated against the current
                        // transaction and product operation.
                        if (priceCategory != null)
                        {
                            ValidationView validation = ProductOperationServiceManager.MyInstance.ValidatePriceCategory(_currentContext.Login, _currentContext.Shift,
                                _currentContext.Transaction, _currentContext.ProductOperation, priceCategory);
                            HelperClass.ShowValidationViewMessage(this, validation);
                            // A rejection keeps a different held _priceCategory, otherwise it
                            // clears to null.
                            if ((validation != null) && (!validation.Value))
                            {
                                // Check if the last selection is still the current selection
                                if ((_priceCategory != null) && (priceCategory.Id != _priceCategory.Id))
                                    priceCategory = _priceCategory;
                                else // The validation was not valid anyway
                                    priceCategory = null;
                            }
                        }

                        // Update context, put the last selection
                        SetCurrent(priceCategory, true);
                        // This records the price category that survived validation, or
                        // String.Empty.
                        SetLastSelectedId(actionInfo, ((priceCategory != null) && (!String.IsNullOrEmpty(priceCategory.Id)))
                            ? priceCategory.Id
                            : String.Empty);
                    }
                    break;
                // Selection/deselection of product category
                case ActionPadActionEnum.ProductCategory:
                    {
                        // Besides storing the selection, this case makes sure the chosen product
                        // category still yields products, loosening other category filters in two
                        // stages if it does not.
                        ProductCategoryView category = null;
                        if (actionInfo.ReferenceIds[0] != "$NONE$")
                            category = ProductOperationServiceManager.MyInstance.GetProductCategory(_currentContext.Login, actionInfo.ReferenceIds[0]);

                        if (category != null)
                        {
                            ValidationView validation = ProductOperationServiceManager.MyInstance.ValidateProductCategory(_currentContext.Login, _currentContext.Shift,
                                _currentContext.Transaction, _currentContext.ProductOperation, category);
                            HelperClass.ShowValidationViewMessage(this, validation);
                            if ((validation != null) && (!validation.Value))
                            {
                                // On rejection the held _productCategory is restored only if its
                                // id differs from the rejected one; otherwise the category is
                                // cleared.
                                if ((_productCategory != null) && (category.Id != _productCategory.Id))
                                    category = _productCategory;
                                else // The validation was not valid anyway
                                    category = null;
                            }
                        }

                        // Update context, put the last selection
                        SetCurrent(category, true);
                        // This id is recorded before the product check below. A later relaxation
                        // of the consumer or validity category does not change the product
                        // category id stored here.
                        SetLastSelectedId(actionInfo, ((category != null) && (!String.IsNullOrEmpty(category.Id)))
                            ? category.Id
                            : String.Empty);

                        // This query runs against the context as updated by SetCurrent above, so
                        // it reflects the newly stored product category and all other current
                        // filters.
                        ProductView[] COProducts = ProductOperationServiceManager.MyInstance.GetProductsFromCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, ProductTypeFilterEnum.All);
                        // A null array and an empty array both count as no products and trigger
                        // the first relaxation stage.
                        if ((COProducts == null) || (COProducts.Length <= 0))
                        {
                            // Don't take the current Consumer Category
                            SetCurrent(null as ConsumerCategoryView, false);
                            // Try to fetch productcategories without ConsumerCategory
                            UpdateContextWithPreferredData(PreferredDataEnum.ConsumerCategory);
                            // The product list is refreshed after the context is refilled with
                            // preferred data for the consumer category only. The query below then
                            // checks whether that was enough.
                            UpdateProductFromCategories();
                            // This second query checks the result of dropping the consumer
                            // category. Only if it is still empty are the validity and consumer
                            // categories both cleared.
                            COProducts = ProductOperationServiceManager.MyInstance.GetProductsFromCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, ProductTypeFilterEnum.All);
                            // The second stage clears both filters and passes the two
                            // PreferredDataEnum flags combined with a bitwise OR, so preferred
                            // data is applied for both at once.
                            if ((COProducts == null) || (COProducts.Length <= 0))
                            {
                                // Don't take the current Consumer Category
                                SetCurrent(null as ConsumerCategoryView, false);
                                // Don't take the current Validity Category
                                SetCurrent(null as ValidityCategoryView, false);
                                // Try to fetch productcategories without ValidityCategory and ConsumerCategory
                                UpdateContextWithPreferredData(PreferredDataEnum.ValidityCategory | PreferredDataEnum.ConsumerCategory);
                                // After this final refresh there is no further check, so the
                                // product list can stay empty when even the wider filter finds
                                // nothing.
                                UpdateProductFromCategories();
                            }
                        }
                    }
                    break;
                // Selection/deselection of validity category
                case ActionPadActionEnum.ValidityCategory:
                    {
                        // Same lookup and fallback as the other category cases, followed by a
                        // single-stage product check.
                        ValidityCategoryView validityCategory = null;
                        if (actionInfo.ReferenceIds[0] != "$NONE$")
                            validityCategory = ProductOperationServiceManager.MyInstance.GetValidityCategory(_currentContext.Login, actionInfo.ReferenceIds[0]);

                        if (validityCategory != null)
                        {
                            ValidationView validation = ProductOperationServiceManager.MyInstance.ValidateValidityCategory(_currentContext.Login, _currentContext.Shift,
                                _currentContext.Transaction, _currentContext.ProductOperation, validityCategory);
                            HelperClass.ShowValidationViewMessage(this, validation);
                            if ((validation != null) && (!validation.Value))
                            {
                                // Check if the last selection is still the current selection
                                if ((_validityCategory != null) && (validityCategory.Id != _validityCategory.Id))
                                    validityCategory = _validityCategory;
                                else // The validation was not valid anyway
                                    validityCategory = null;
                            }
                        }

                        // Update context, put the last selection
                        SetCurrent(validityCategory, true);
                        // This records the validity category kept after validation, before the
                        // product check below may clear the consumer category.
                        SetLastSelectedId(actionInfo, ((validityCategory != null) && (!String.IsNullOrEmpty(validityCategory.Id)))
                            ? validityCategory.Id
                            : String.Empty);

                        // The products are queried with the new validity category already stored
                        // by SetCurrent above.
                        ProductView[] VCOProducts = ProductOperationServiceManager.MyInstance.GetProductsFromCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, ProductTypeFilterEnum.All);
                        // Only the consumer category is relaxed here. Unlike the product category
                        // case, the validity category just chosen is not cleared, and no second
                        // query follows.
                        if ((VCOProducts == null) || (VCOProducts.Length <= 0))
                        {
                            // Don't take the current Consumer Category
                            SetCurrent(null as ConsumerCategoryView, false);
                            // Try to fetch productcategories without ConsumerCategory
                            UpdateContextWithPreferredData(PreferredDataEnum.ConsumerCategory);
                            // The product list is refreshed once after preferred consumer category
                            // data is applied; its result is not checked.
                            UpdateProductFromCategories();
                        }
                    }
                    break;
                // Selection/deselection of consumer category
                case ActionPadActionEnum.ConsumerCategory:
                    {
                        // Same lookup, validation and fallback as the other category cases, with
                        // no product check afterwards.
                        ConsumerCategoryView consumerCategory = null;
                        if (actionInfo.ReferenceIds[0] != "$NONE$")
                            consumerCategory = ProductOperationServiceManager.MyInstance.GetConsumerCategory(_currentContext.Login, actionInfo.ReferenceIds[0]);

                        if (consumerCategory != null)
                        {
                            ValidationView validation = ProductOperationServiceManager.MyInstance.ValidateConsumerCategory(_currentContext.Login, _currentContext.Shift,
                                _currentContext.Transaction, _currentContext.ProductOperation, consumerCategory);
                            HelperClass.ShowValidationViewMessage(this, validation);
                            // A rejected consumer category reverts to a different held
                            // _consumerCategory, otherwise it becomes null.
                            if ((validation != null) && (!validation.Value))
                            {
                                // Check if the last selection is still the current selection
                                if ((_consumerCategory != null) && (consumerCategory.Id != _consumerCategory.Id))
                                    consumerCategory = _consumerCategory;
                                else // The validation was not valid anyway
                                    consumerCategory = null;
                            }
                        }

                        // Update context, put the last selection
                        SetCurrent(consumerCategory, true);
                        // This records the consumer category that survived validation, or
                        // String.Empty when none did.
                        SetLastSelectedId(actionInfo, ((consumerCategory != null) && (!String.IsNullOrEmpty(consumerCategory.Id)))
                            ? consumerCategory.Id
                            : String.Empty);
                    }
                    break;
                // Selection/deselection of a product
                case ActionPadActionEnum.Product:
                    {
                        // A product selection follows the same lookup, validation and fallback
                        // steps. It is stored through the single-argument SetCurrent overload, as
                        // in the B2C case.
                        ProductView product = null;
                        if (actionInfo.ReferenceIds[0] != "$NONE$")
                            product = ProductOperationServiceManager.MyInstance.GetProduct(_currentContext.Login, actionInfo.ReferenceIds[0]);

                        if (product != null)
                        {
                            ValidationView validation = ProductOperationServiceManager.MyInstance.ValidateProduct(_currentContext.Login, _currentContext.Shift,
                                _currentContext.Transaction, _currentContext.ProductOperation, product);
                            HelperClass.ShowValidationViewMessage(this, validation);
                            // A rejected product is replaced by a different held _product.
                            // Otherwise it is cleared, so a rejected re-selection of the held
                            // product removes it.
                            if ((validation != null) && (!validation.Value))
                            {
                                // Check if the last selection is still the current selection
                                if ((_product != null) && (product.Id != _product.Id))
                                    product = _product;
                                else // The validation was not valid anyway
                                    product = null;
                            }
                        }

                        // Update context, put the last selection
                        SetCurrent(product);
                        // This records the id of the product actually kept, or String.Empty when
                        // the selection ended up null.
                        SetLastSelectedId(actionInfo, ((product != null) && (!String.IsNullOrEmpty(product.Id)))
                            ? product.Id
                            : String.Empty);
                    }
                    break;
            }
            // The cursor is restored once, after whichever case ran, including the unmatched case
            // that did nothing.
            Cursor = Cursors.Default;
        }

        #endregion
    }
}
