/*
 * Keeps the cash desk window's current product operation in step with the chosen product and its
 * categories, and derives the dates, prices, texts, lights mode and enabled buttons that the
 * window shows from it. SetCurrent(ProductView) validates a product, falling back first to the
 * preferred product and then to the first listed product, and then aligns the product, validity
 * and consumer categories before refreshing. UpdateCurrentOperation is the central refresh: it
 * recomputes validity dates, then prices, then the operation's string representations, and finally
 * the enabled actions. All methods share _currentContext.ProductOperation, _product and cached
 * display fields, and most of them compare old and new values so that property change
 * notifications are raised only when something shown actually changed.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

using TorvoZo.Drawing;
using Torvozo.Internationalization;
using TorvoZo.Windows.Forms;

using Torvozo.CashDeskServices;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.Application;
using Torvozo.Helpers;
using Torvozo.Services;

namespace Torvozo.CashDeskApplication
{
    internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
    {
        #region private methods

        /// <summary>
        /// Makes the given product current and writes its Id into the operation. If validation
        /// rejects it, the method recurses with the preferred product, or with the first entry of
        /// GetProducts, or with null, whichever comes first in that order. A null product reloads
        /// the preferred categories and picks a product from them; a non-null one makes its own
        /// categories current.
        /// </summary>
        private void SetCurrent(ProductView product)
        {
            // Returns early when nothing changes: both are null, or both carry the same non-empty
            // Id. A product whose Id is null or empty never matches here, so it is processed again
            // on every call.
            if (product == null && _product == null || product != null && !string.IsNullOrEmpty(product.Id) && _product != null && product.Id == _product.Id)
            {
                return;
            }

            _product = product;
            // The Id is written before ValidateProduct runs, because the operation passed to the
            // service has to carry the candidate product.
            _currentContext.ProductOperation.ProductId = (_product != null && !string.IsNullOrEmpty(_product.Id) ? _product.Id : string.Empty);

            if (_product != null)
            {
                ValidationView validationView = ProductOperationServiceManager.MyInstance.ValidateProduct(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, _product);

                // A null validation result counts as success; only an explicit false starts the
                // fallback chain.
                if (validationView != null && !validationView.Value)
                {
                    ProductView preferredProduct = ProductOperationServiceManager.MyInstance.GetPreferredProduct(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    // As with the first candidate, the operation's ProductId is switched to the
                    // preferred product before it is validated.
                    _currentContext.ProductOperation.ProductId = (preferredProduct != null && !string.IsNullOrEmpty(preferredProduct.Id) ? preferredProduct.Id : string.Empty);
                    validationView = ProductOperationServiceManager.MyInstance.ValidateProduct(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, preferredProduct);

                    if (validationView != null && !validationView.Value)
                    {
                        // Only the first product of this list is tried; the later entries are
                        // never validated here.
                        ProductView[] products = ProductOperationServiceManager.MyInstance.GetProducts(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                        if (products != null && products.Length > 0)
                        {
                            _currentContext.ProductOperation.ProductId = (products[0] != null && !string.IsNullOrEmpty(products[0].Id) ? products[0].Id : string.Empty);
                            validationView = ProductOperationServiceManager.MyInstance.ValidateProduct(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, products[0]);

                            // A null result or true accepts products[0], and the recursive call
                            // then runs the full refresh for it.
                            if (validationView == null || validationView.Value)
                            {
                                SetCurrent(products[0]);
                                return;
                            }
                        }

                        // No fallback validated, so the recursion clears the selection. _product
                        // still holds the rejected product at this point, so the guard at the top
                        // does not stop the call, and it reaches the null branch below with an
                        // empty ProductId.
                        SetCurrent((ProductView)null);
                        return;
                    }
                    else
                    {
                        // The preferred product passed validation, or the service returned no
                        // verdict. If GetPreferredProduct returned null, this call behaves like
                        // clearing the selection.
                        SetCurrent(preferredProduct);
                        return;
                    }
                }
            }

            // With no product, preferred product, validity and consumer categories are loaded into
            // the context first, so that UpdateProductFromCategories searches within them. That
            // method may call SetCurrent again with the product it finds.
            if (_product == null)
            {
                UpdateContextWithPreferredData(PreferredDataEnum.ProductCategory | PreferredDataEnum.ValidityCategory | PreferredDataEnum.ConsumerCategory);
                UpdateProductFromCategories();
            }
            else
            {
                // Each of the three categories follows the same pattern: use the category
                // referenced by the product if the lookup finds it; otherwise clear the selection
                // and fall back to the service's preferred category.
                ProductCategoryView productCategory = ProductOperationServiceManager.MyInstance.GetProductCategory(_currentContext.Login, _product.ProductCategoryId);

                if (productCategory != null)
                {
                    SetCurrent(productCategory, false);
                }
                else
                {
                    // Clearing before the preferred category is set means a null preferred
                    // category leaves the selection empty rather than keeping the previous one.
                    SetCurrent((ProductCategoryView)null, false);
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredProductCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation), false);
                }

                ValidityCategoryView validityCategory = ProductOperationServiceManager.MyInstance.GetValidityCategory(_currentContext.Login, _product.ValidityCategoryId);

                if (validityCategory != null)
                {
                    SetCurrent(validityCategory, false);
                }
                else
                {
                    SetCurrent((ValidityCategoryView)null, false);
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredValidityCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation), false);
                }
                
                ConsumerCategoryView consumerCategory = ProductOperationServiceManager.MyInstance.GetConsumerCategory(_currentContext.Login, _product.ConsumerCategoryId);

                if (consumerCategory != null)
                {
                    SetCurrent(consumerCategory, false);
                }
                else
                {
                    SetCurrent((ConsumerCategoryView)null, false);
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredConsumerCategory(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation), false);
                }
                
                // The date and issuing media type defaults are refreshed only after the categories
                // are in place, and the operation and action pad are refreshed last so they see
                // the final state.
                UpdateContextWithPreferredData(PreferredDataEnum.Date | PreferredDataEnum.IssuingMediaType);
                
                UpdateCurrentOperation();
                UpdateActionPad();
            }
        }

        /// <summary>
        /// Picks the first product that matches the current categories and passes validation, where
        /// a null result counts as passing, and makes it current. An empty or null list, or a list
        /// in which every product fails, yields null.
        /// </summary>
        private void UpdateProductFromCategories()
        {
            ProductView product = null;
            ProductView[] products = ProductOperationServiceManager.MyInstance.GetProductsFromCategories(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, ProductTypeFilterEnum.None);

            if (products != null && products.Length > 0)
            {
                ValidationView validationView;

                foreach (ProductView productTmp in products)
                {
                    validationView = ProductOperationServiceManager.MyInstance.ValidateProduct(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation, productTmp);

                    if (validationView == null || validationView.Value)
                    {
                        product = productTmp;
                        break;
                    }
                }
            }

            // Uses the same "unchanged" rule as SetCurrent. When the product is unchanged, only
            // the operation display is refreshed. Otherwise SetCurrent takes over; when it
            // receives null while _product is null, its guard returns at once, so this mutual
            // recursion ends after at most one extra round.
            if (product == null && _product == null || product != null && !string.IsNullOrEmpty(product.Id) && _product != null && product.Id == _product.Id)
            {
                UpdateCurrentOperation();
            }
            else
            {
                SetCurrent(product);
            }
        }

        /// <summary>
        /// Refreshes everything derived from the current operation. Dates come before prices, so
        /// the operation passed to the price calculation already carries the validity dates written
        /// in this pass.
        /// </summary>
        private void UpdateCurrentOperation()
        {
            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodInfo.GetCurrentMethod());
            }

            try
            {
                UpdateCurrentOperationValidityDates();
                UpdateCurrentOperationPrices();

                // The service builds the operation's texts. Unlike the validation calls elsewhere,
                // a null result here is treated as failure and triggers the local fallback below,
                // which is shown to the user first by ShowValidationViewMessage.
                ValidationView validationView = ProductOperationServiceManager.MyInstance.SetProductOperationStringRepresentations(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, validationView);

                if (validationView == null || !validationView.Value)
                {
                    // Fallback texts: primary is the product text; secondary is the catalog text,
                    // joined with the price category text through the hyphen format when both are
                    // present. For example, product "P", catalog "C" and price category "R" give
                    // primary "P", secondary "C" joined with "R", and a full text of "P" joined
                    // with that secondary part.
                    _currentContext.ProductOperation.PrimaryShortStringRepresentation = (_product != null && !string.IsNullOrEmpty(_product.StringRepresentation) ? _product.StringRepresentation : string.Empty);
                    _currentContext.ProductOperation.SecondaryShortStringRepresentation = (_catalog != null && !string.IsNullOrEmpty(_catalog.StringRepresentation) ? _catalog.StringRepresentation : string.Empty);

                    if (_priceCategory != null && !string.IsNullOrEmpty(_priceCategory.StringRepresentation))
                    {
                        if (string.IsNullOrEmpty(_currentContext.ProductOperation.SecondaryShortStringRepresentation))
                        {
                            _currentContext.ProductOperation.SecondaryShortStringRepresentation = _priceCategory.StringRepresentation;
                        }
                        else
                        {
                            _currentContext.ProductOperation.SecondaryShortStringRepresentation = string.Format(LocalizedText.StringConcatenationHyphen, _currentContext.ProductOperation.SecondaryShortStringRepresentation, _priceCategory.StringRepresentation);
                        }
                    }

                    // The full text starts from the primary part. If the primary part is empty,
                    // the secondary part alone is used, so no format is ever applied to an empty
                    // operand.
                    _currentContext.ProductOperation.StringRepresentation = _currentContext.ProductOperation.PrimaryShortStringRepresentation;

                    if (!string.IsNullOrEmpty(_currentContext.ProductOperation.SecondaryShortStringRepresentation))
                    {
                        if (string.IsNullOrEmpty(_currentContext.ProductOperation.StringRepresentation))
                        {
                            _currentContext.ProductOperation.StringRepresentation = _currentContext.ProductOperation.SecondaryShortStringRepresentation;
                        }
                        else
                        {
                            _currentContext.ProductOperation.StringRepresentation = string.Format(LocalizedText.StringConcatenationHyphen, _currentContext.ProductOperation.StringRepresentation, _currentContext.ProductOperation.SecondaryShortStringRepresentation);
                        }
                    }
                }

                // The first two display lines are always notified, because the string
                // representations may have changed even when the prices did not.
                OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationData1stLine"));
                OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationData2ndLine"));

                // False requests a full recomputation of the enabled actions, not just the part
                // that depends on the selected operation.
                UpdateEnabledActions(false);
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodInfo.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// Computes the validity start date from the last selected date and time and the date and
        /// time modes, lets the service set the end date, and builds the third display line text
        /// and colour. With no product operation, the text stays empty and the colour stays at the
        /// base colour.
        /// </summary>
        private void UpdateCurrentOperationValidityDates()
        {
            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodInfo.GetCurrentMethod());
            }

            try
            {
                string dates = string.Empty;
                Color datesColor = base.CurrentOperationData3rdLine.Color;

                if (_currentContext.ProductOperation != null)
                {
                    // A hidden date picker pins the date to today, and with the time picker also
                    // hidden the current time of day is used. A visible date with a hidden time
                    // resets the time to midnight.
                    if (_dateMode == DateMode.Hidden)
                    {
                        _lastSelectedValidityStartDate = DateTime.Today;

                        if (_timeMode == TimeMode.Hidden)
                        {
                            _lastSelectedValidityStartTime = DateTime.Now.TimeOfDay;
                        }
                    }
                    else if (_timeMode == TimeMode.Hidden)
                    {
                        _lastSelectedValidityStartTime = new TimeSpan();
                    }
                    
                    // Default case: the start is the selected date at midnight, shown in the
                    // highlight colour.
                    _currentContext.ProductOperation.ValidityStartDate = _lastSelectedValidityStartDate.Date;
                    datesColor = TorvoZo.Drawing.Colors.Anthracite;

                    // When both pickers are hidden, the start is today plus the current time, for
                    // example today at 14:30:05, and the base colour is used.
                    if (_dateMode == DateMode.Hidden && _timeMode == TimeMode.Hidden)
                    {
                        _currentContext.ProductOperation.ValidityStartDate = _lastSelectedValidityStartDate.Date.Add(_lastSelectedValidityStartTime);
                        datesColor = base.CurrentOperationData3rdLine.Color;
                    }
                    else if (!string.IsNullOrEmpty(_currentContext.ProductOperation.ValidityCategoryId))
                    {
                        ValidityCategoryView validityCategory = ProductOperationServiceManager.MyInstance.GetValidityCategory(_currentContext.Login, _currentContext.ProductOperation.ValidityCategoryId);

                        if (validityCategory != null)
                        {
                            // Time-based validity categories keep the selected time, for example
                            // the selected date plus 08:15. A category that is not time based with
                            // a hidden date picker uses DateTime.Now. Any other case keeps the
                            // midnight start set above.
                            if (validityCategory.IsTimeBased)
                            {
                                _currentContext.ProductOperation.ValidityStartDate = _lastSelectedValidityStartDate.Date.Add(_lastSelectedValidityStartTime);
                                datesColor = TorvoZo.Drawing.Colors.Anthracite;
                            }
                            else if (_dateMode == DateMode.Hidden)
                            {
                                _currentContext.ProductOperation.ValidityStartDate = DateTime.Now;
                                datesColor = base.CurrentOperationData3rdLine.Color;
                            }
                        }
                    }

                    // The end is first set equal to the start with NoValidityEndDate set to true.
                    // Only SetProductValidityEndDate can replace these values; if it leaves them
                    // as they are, no end date is shown.
                    _currentContext.ProductOperation.ValidityEndDate = _currentContext.ProductOperation.ValidityStartDate;
                    _currentContext.ProductOperation.NoValidityEndDate = true;
                    
                    ValidationView validationView = ProductOperationServiceManager.MyInstance.SetProductValidityEndDate(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    Torvozo.Application.HelperClass.ShowValidationViewMessage(this, validationView);

                    // A non-null period text from the service takes priority over the local
                    // formatting below.
                    string periodResult = ProductOperationServiceManager.MyInstance.FormatProductValidityPeriod(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    if (periodResult != null)
                    {
                        dates = periodResult;
                    }
                    else
                    {
                        // A deposit only affects the text when the operation is flagged as a
                        // deposit and ValidateDeposit returns null or true.
                        bool deposit = false;

                        if (_currentContext.ProductOperation.Deposit)
                        {
                            ValidationView depositValidationView = ProductOperationServiceManager.MyInstance.ValidateDeposit(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                            deposit = (depositValidationView == null || depositValidationView.Value);
                        }
                        
                        DateTime startDate = _currentContext.ProductOperation.ValidityStartDate;

                        if (startDate != DateTime.MinValue)
                        {
                            // A start at exactly midnight is shown as a short date only; any other
                            // time shows the date and the time. DateTime.MinValue leaves the text
                            // empty.
                            if (startDate.TimeOfDay == new TimeSpan(0, 0, 0))
                            {
                                dates = startDate.ToShortDateString();
                            }
                            else
                            {
                                dates = startDate.ToString();
                            }
                        }

                        // The end date is appended with the arrow format only if setting the end
                        // date did not fail, the operation is not a valid deposit, an end date
                        // exists, the end date is not DateTime.MaxValue and it lies strictly after
                        // the start.
                        if (validationView == null || validationView.Value)
                        {
                            if (!deposit && !_currentContext.ProductOperation.NoValidityEndDate)
                            {
                                DateTime endDate = _currentContext.ProductOperation.ValidityEndDate;

                                if (endDate != DateTime.MaxValue && startDate < endDate)
                                {
                                    if (endDate.TimeOfDay == new TimeSpan(0, 0, 0))
                                    {
                                        dates = string.Format(LocalizedText.StringConcatenationArrow, dates, endDate.ToShortDateString());
                                    }
                                    else
                                    {
                                        dates = string.Format(LocalizedText.StringConcatenationArrow, dates, endDate.ToString());
                                    }
                                }
                            }
                        }

                        // For a valid deposit, the localized deposit label is put in front of the
                        // dates using the hyphen format.
                        if (deposit)
                        {
                            dates = string.Format(LocalizedText.StringConcatenationHyphen, FindMessage(LocalizationEnum.Deposit), dates);
                        }
                    }
                }

                // The third line is notified only when its text or its colour changed.
                if (_currentOperationData3rdLineText != dates || _currentOperationData3rdLineColor != datesColor)
                {
                    _currentOperationData3rdLineText = dates;
                    _currentOperationData3rdLineColor = datesColor;
                    OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationData3rdLine"));
                }
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodInfo.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// Recomputes the unit price and due price texts and the additional information on the
        /// second line. The prices are calculated only while the operation is valid; otherwise the
        /// calculation mode stays None and both price texts end up empty.
        /// </summary>
        private void UpdateCurrentOperationPrices()
        {
            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodInfo.GetCurrentMethod());
            }

            try
            {
                _currentContext.ProductOperation.NoUnitPrice = false;

                // The previous calculator is discarded on every call. A new one exists afterwards
                // only if the operation was valid at this point.
                if (_currentProductOperationPriceCalculator != null)
                {
                    _currentProductOperationPriceCalculator = null;
                }

                CurrentProductOperationPriceCalculator.PriceCalculationModeEnum priceCalculationMode = CurrentProductOperationPriceCalculator.PriceCalculationModeEnum.None;
                decimal unitPrice = 0;
                decimal duePrice = 0;

                // _isCurrentOperationValid is read later by UpdateEnabledActions to decide whether
                // the Validate button is enabled.
                _isCurrentOperationValid = HelperClass.ProductOperationIsValid(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                if (_isCurrentOperationValid)
                {
                    Cursor = Cursors.WaitCursor;

                    _currentProductOperationPriceCalculator = new CurrentProductOperationPriceCalculator(_currentContext);
                    // Product validation must succeed, or return null, before UpdateUnitPrice
                    // runs. On failure the mode stays None and the prices stay at zero.
                    ValidationView validationView = _currentProductOperationPriceCalculator.ValidateProducts();

                    Torvozo.Application.HelperClass.ShowValidationViewMessage(this, validationView);

                    if (validationView == null || validationView.Value)
                    {
                        validationView = _currentProductOperationPriceCalculator.UpdateUnitPrice(out priceCalculationMode, out unitPrice, out duePrice);

                        Torvozo.Application.HelperClass.ShowValidationViewMessage(this, validationView);
                    }

                    // Validity is checked again after the calculator has run, and this second
                    // result is the one kept.
                    _isCurrentOperationValid = HelperClass.ProductOperationIsValid(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);

                    Cursor = Cursors.Default;
                }

                string oldData2ndLineAdditionalInfo = _currentOperationData2ndLineAdditionalInfo;

                // The localized note about mandatory additional product prices is shown only in
                // MainAndMandatoryProducts mode; in every other mode it is null.
                if (priceCalculationMode == CurrentProductOperationPriceCalculator.PriceCalculationModeEnum.MainAndMandatoryProducts)
                {
                    _currentOperationData2ndLineAdditionalInfo = FindMessage(LocalizationEnum.WithMandatoryAdditionalProductsPrices);
                }
                else
                {
                    _currentOperationData2ndLineAdditionalInfo = null;
                }

                if (oldData2ndLineAdditionalInfo != _currentOperationData2ndLineAdditionalInfo)
                {
                    OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationData2ndLine"));
                }

                string oldUnitPrice = _currentOperationUnitPriceText;
                string oldPrice = _currentOperationPriceText;

                // Both texts are cleared first, so they stay empty when no price was calculated. A
                // null from Format is also turned into an empty string.
                _currentOperationUnitPriceText = string.Empty;
                _currentOperationPriceText = string.Empty;

                if (priceCalculationMode != CurrentProductOperationPriceCalculator.PriceCalculationModeEnum.None)
                {
                    CurrencyView currency = CurrencyServiceManager.MyInstance.GetCurrency(_currentContext.Login, _currentContext.ProductOperation.CurrencyId);

                    string formattedUnitPrice = CurrencyServiceManager.MyInstance.Format(unitPrice, currency);
                    _currentOperationUnitPriceText = (formattedUnitPrice == null ? string.Empty : formattedUnitPrice);
                    
                    string formattedPrice = CurrencyServiceManager.MyInstance.Format(duePrice, currency);
                    _currentOperationPriceText = (formattedPrice == null ? string.Empty : formattedPrice);
                }

                // Each price line is notified separately, and only when its text differs from the
                // previous value.
                if (oldUnitPrice != _currentOperationUnitPriceText)
                {
                    OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationUnitPrice"));
                }

                if (oldPrice != _currentOperationPriceText)
                {
                    OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationPrice"));
                }
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodInfo.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// Keeps the operation's order voucher flag in line with the B2B customer. It is switched
        /// on only for a customer that must use order vouchers and only while no operations are
        /// displayed. It is kept on only while the customer requires it and the last displayed
        /// operation, if there is one, is a product operation with the flag set.
        /// </summary>
        private void UpdateCurrentOperationOrderVoucher()
        {
            bool oldOrderVoucher = _currentContext.ProductOperation.OrderVoucher;

            if (_currentContext.ProductOperation.OrderVoucher)
            {
                if (_b2bCustomer == null || !_b2bCustomer.MustUseOrderVoucher)
                {
                    _currentContext.ProductOperation.OrderVoucher = false;
                }
                else
                {
                    // The flag is dropped when the last displayed entry is not a product
                    // operation, or is a product operation without an order voucher.
                    if (_operationsToDisplay != null && _operationsToDisplay.Count > 0 && (!(_operationsToDisplay[_operationsToDisplay.Count - 1].Tag is ProductOperationView) || !((ProductOperationView)_operationsToDisplay[_operationsToDisplay.Count - 1].Tag).OrderVoucher))
                    {
                        _currentContext.ProductOperation.OrderVoucher = false;
                    }
                }
            }
            else
            {
                if (_b2bCustomer != null && _b2bCustomer.MustUseOrderVoucher)
                {
                    if (_operationsToDisplay == null || _operationsToDisplay.Count == 0)
                    {
                        _currentContext.ProductOperation.OrderVoucher = true;
                    }
                }
            }

            bool lightsModeModified = false;

            // Only an actual change of the flag updates the information area. When the flag is
            // switched on, _b2bCustomer cannot be null, because the flag is set to true only in
            // the branch that checked it.
            if (!oldOrderVoucher && _currentContext.ProductOperation.OrderVoucher)
            {
                UpdateInformationData(false, FindMessage(LocalizationEnum.OrderVoucherCapture), _b2bCustomer.StringRepresentation);

                lightsModeModified = true;
            }
            else if (oldOrderVoucher && !_currentContext.ProductOperation.OrderVoucher)
            {
                UpdateInformationData(true, null, null);

                lightsModeModified = true;
            }

            if (lightsModeModified)
            {
                OnPropertyChanged(new PropertyChangedEventArgs("LightsMode"));
            }
        }

        /// <summary>
        /// Computes the flags for the window's buttons. With true, the flags from the last full
        /// pass are kept and only Delete and AddPaymentMode are recomputed from the selected
        /// operation.
        /// </summary>
        private void UpdateEnabledActions(bool onlyUpdateEnabledActionsFromSelectedOperation)
        {
            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodInfo.GetCurrentMethod());
            }

            try
            {
                // While any waiting state is active or the pad is disabled, every action is turned
                // off and the refresh is marked as pending, so a later call can rebuild the flags.
                if (_waitRefreshFromConstructor || _waitEnabledActionsRefreshFromUserAction || _waitClearIssuingDone || _waitIssuingDoneNewTransaction || !CashDeskPad.Enabled)
                {
                    _refreshEnabledActionsNeeded = true;
                    EnabledActions = 0;
                }
                else
                {
                    _refreshEnabledActionsNeeded = false;

                    EnabledActions4CashDeskWindowEnum enabledActions = 0;

                    if (onlyUpdateEnabledActionsFromSelectedOperation)
                    {
                        enabledActions = EnabledActions;

                        // Delete and AddPaymentMode are cleared first so that the
                        // selected-operation check below is the only thing that can set them
                        // again.
                        enabledActions &= ~EnabledActions4CashDeskWindowEnum.EnableButtonAddPaymentMode;     // we remove enabled status for add payment mode if we had it
                        enabledActions &= ~EnabledActions4CashDeskWindowEnum.EnableButtonDelete;        // we remove enabled status for delete if we had it
                    }
                    else
                    {
                        // Without the right to add payment modes, the window is forced back to
                        // sale mode and the switch button stays disabled; a null result counts as
                        // allowed.
                        ValidationView validationView = TransactionServiceManager.MyInstance.GetTransactionRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, TransactionFunctionEnum.PaymentModeAdd);

                        if (validationView == null || validationView.Value)
                        {
                            enabledActions |= EnabledActions4CashDeskWindowEnum.EnableButtonSwitchOperationType;     // we activate enabled status for switching between sale and payment mode if we are allowed to
                        }
                        else
                        {
                            CurrentOperationTypeIsSale = true;
                        }

                        // Validate is enabled for a valid current operation either when the
                        // transaction end is shown or the list is empty and issuing is done, or
                        // when the last listed operation is not a product return.
                        if (((_showTransactionEnd || _operationsToDisplay == null || _operationsToDisplay.Count == 0) && IssuingManager.IsIssuingDone() && _isCurrentOperationValid) || (_operationsToDisplay != null && _operationsToDisplay.Count > 0 && _operationsToDisplay[_operationsToDisplay.Count - 1].Type != OperationTypeEnum.ProductReturning && _isCurrentOperationValid))
                        {
                            enabledActions |= EnabledActions4CashDeskWindowEnum.EnableButtonValidate;     // we activate enabled status for validate if we are allowed to
                        }

                        if (_operationsToDisplay != null && _operationsToDisplay.Count > 0)
                        {
                            enabledActions |= EnabledActions4CashDeskWindowEnum.EnableButtonClose;     // we activate enabled status for close if we are allowed to
                        }
                    }

                    // Delete and AddPaymentMode are considered only for a selected product
                    // operation, with issuing done, no transaction end shown, no pending clearing
                    // of issuing and no orders being closed.
                    if (!_showTransactionEnd && IssuingManager.IsIssuingDone() && !_waitClearIssuingDone && !_closingOrders && SelectedOperation != null && SelectedOperation.Tag is ProductOperationView)
                    {
                        ProductOperationDeletionModeEnum? productOperationDeletionMode = TransactionServiceManager.MyInstance.GetProductOperationDeletionMode(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, (ProductOperationView)SelectedOperation.Tag);

                        if (productOperationDeletionMode.HasValue)
                        {
                            switch (productOperationDeletionMode.Value)
                            {
                                // Realtime deletion always enables Delete, and AddPaymentMode is
                                // enabled as well when the selected operation is a sale.
                                case ProductOperationDeletionModeEnum.Realtime:
                                    enabledActions |= EnabledActions4CashDeskWindowEnum.EnableButtonDelete;     // we activate enabled status for delete if we are allowed to
                                    
                                    if (SelectedOperation.Type == OperationTypeEnum.ProductSelling)
                                    {
                                        enabledActions |= EnabledActions4CashDeskWindowEnum.EnableButtonAddPaymentMode;     // we activate enabled status for add payment mode if we are allowed to (as if the sale has been validated the add payment button is necessarily activated)
                                    }
                                    break;

                                // Asynchronous deletion enables Delete only with the
                                // ProductOperationDeletion right, where null counts as allowed.
                                // Any other mode, or no mode at all, leaves both buttons off.
                                case ProductOperationDeletionModeEnum.Asynchronous:
                                    ValidationView validationView = TransactionServiceManager.MyInstance.GetTransactionRight(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, TransactionFunctionEnum.ProductOperationDeletion);

                                    if (validationView == null || validationView.Value)
                                    {
                                        enabledActions |= EnabledActions4CashDeskWindowEnum.EnableButtonDelete;     // we activate enabled status for delete if we are allowed to
                                    }
                                    break;
                            }
                        }
                    }

                    EnabledActions = enabledActions;
                }
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodInfo.GetCurrentMethod());
                }
            }
        }

        #endregion
    }
}
