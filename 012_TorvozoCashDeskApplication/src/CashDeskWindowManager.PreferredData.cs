/*
 * Refreshes the cash desk's current sale context from service-provided preferences and rebuilds
 * the on-screen list of transaction operations. UpdateContextWithPreferredData takes a flags value
 * that picks which sections to refresh, with None meaning every section. It runs the sections in a
 * fixed order against _currentContext and the mode fields (_depositMode, _dateMode, _timeMode,
 * _ticketMediumTypeMode, _frontalFeedingMode), then redraws the action pad at most once.
 * CreateNewCurrentProductOperation copies the current product operation into a fresh one and
 * re-applies the quantity, date and medium preferences to it.
 * UpdateOperationsToShowWithTransactionData rebuilds the operation dictionary, the bound display
 * list and the running balance from the transaction's product and payment operations, then raises
 * change notifications.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;
using TorvoZo.Windows.Forms;
using TorvoZo.Resources;
using TorvoZo.Resources.CashDeskServices;
using CrystalDecisions.Shared;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Windows.Forms;
using Torvozo.Application;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.ConfiguratorApplication;
using Torvozo.CRMApplication;
using Torvozo.Helpers;
using Torvozo.Internationalization;
using Torvozo.Services;

namespace Torvozo.CashDeskApplication
{
    // Partial class CashDeskWindowManager
    partial class CashDeskWindowManager
    {
        #region Feature: Update with services data

        /// <summary>
        /// Each section below runs when preferredData is None or when its own bit is set, so one
        /// call can refresh any mix of sections. The order matters because most service queries
        /// receive _currentContext.ProductOperation, and earlier sections write to it: quantity,
        /// deposit, application id and currency are set before customers, categories, product and
        /// medium are looked up. Sections that change what the pad shows set updatePad, and
        /// UpdateActionPad runs once at the end.
        /// </summary>
        private void UpdateContextWithPreferredData(PreferredDataEnum preferredData)
        {
            // Entry and exit tracing are paired through the finally block, so the exit trace is
            // written even when a section throws.
            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodInfo.GetCurrentMethod(), preferredData.ToString());
            }
            try
            {
                // Collects whether any section changed something shown on the action pad, so the
                // pad is rebuilt at most once per call.
                bool updatePad = false;

                #region Type of product operation

                // Example: passing Quantity | Date makes this test false for CurrentActionType, so
                // the operation type is left as it is. Passing None makes it true.
                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.CurrentActionType) == PreferredDataEnum.CurrentActionType))
                {
                    // A refresh of this section always returns the desk to sale mode.
                    // CreateNewCurrentProductOperation reads this flag.
                    CurrentOperationTypeIsSale = true;
                }
                
                #endregion
                
                #region Action pad

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.CashDeskPad) == PreferredDataEnum.CashDeskPad))
                {
                    updatePad = true;

                    // The pad is emptied and the start panel reference is dropped before loading,
                    // so the reference stays null if the new view yields no controls.
                    HelperClass.ClearActionPad(CashDeskPad);
                    this._actionPadStartPanel = null;

                    // With no context or no login, the main pad is requested with a null services
                    // login.
                    ActionPadView actionPadView = ActionPadServiceManager.MyInstance.GetMainActionPad(
                        this._currentContext != null && this._currentContext.Login != null ? this._currentContext.Login.GetServicesLogin() : null,
                        ActionPadRoleEnum.General);
                    
                    // The first control produced from the view becomes the start panel. Any
                    // further controls stay on the pad but are not referenced here.
                    List<Control> loadedControls = HelperClass.LoadActionPadView(actionPadView, CashDeskPad);
                    if (loadedControls.Count > 0)
                    {
                        this._actionPadStartPanel = loadedControls[0];
                    }
                }
                
                #endregion

                #region Custom action pad

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.FavoriteCustomPad) == PreferredDataEnum.FavoriteCustomPad))
                {
                    updatePad = true;

                    // The previous favorite panel is disposed and its reference cleared before
                    // reloading. If the service view yields no controls, the field therefore stays
                    // null instead of pointing to a disposed control.
                    if (this._actionPadFavoriteCustomPanel != null)
                    {
                        this._actionPadFavoriteCustomPanel.Dispose();
                    }

                    this._actionPadFavoriteCustomPanel = null;

                    ActionPadView actionPadView = ActionPadServiceManager.MyInstance.GetMainActionPad(
                        this._currentContext != null && this._currentContext.Login != null ? this._currentContext.Login.GetServicesLogin() : null,
                        ActionPadRoleEnum.Favorite);

                    // The favorite view is loaded into the same CashDeskPad container as the main
                    // pad.
                    List<Control> loadedControls = HelperClass.LoadActionPadView(actionPadView, CashDeskPad);
                    if (loadedControls.Count > 0)
                    {
                        this._actionPadFavoriteCustomPanel = loadedControls[0];
                    }
                }
                
                #endregion

                #region Quantity

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.Quantity) == PreferredDataEnum.Quantity))
                {
                    // The quantity starts at int.MinValue and keeps that value when the service
                    // returns no quantity filter.
                    this._withQuantityConcat = false;
                    _currentContext.ProductOperation.Quantity = int.MinValue;

                    NumericAttributeTypeView numericAttributeTypeView = ProductOperationServiceManager.MyInstance.GetQuantityFilter(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,                        
                        _currentContext.ProductOperation);

                    if (numericAttributeTypeView != null)
                    {
                        // The default value is converted by type. An int is used as is. A decimal
                        // is truncated toward zero by decimal.ToInt32, so 2.7 becomes 2. Any other
                        // value is parsed from its string form, so "3" becomes 3. If parsing
                        // fails, the filter's MinValue is used. decimal.ToInt32 throws
                        // OverflowException for values outside the int range.
                        if (numericAttributeTypeView.DefaultValue is int)
                        {
                            _currentContext.ProductOperation.Quantity = (int)numericAttributeTypeView.DefaultValue;
                        }
                        else if (numericAttributeTypeView.DefaultValue is decimal)
                        {
                            _currentContext.ProductOperation.Quantity = decimal.ToInt32((decimal)numericAttributeTypeView.DefaultValue);
                        }
                        else
                        {
                            decimal priceDecimal;
                            if (decimal.TryParse(numericAttributeTypeView.DefaultValue.ToString(), out priceDecimal))
                            {
                                _currentContext.ProductOperation.Quantity = decimal.ToInt32(priceDecimal);
                            }
                            else
                            {
                                _currentContext.ProductOperation.Quantity = decimal.ToInt32(numericAttributeTypeView.MinValue);
                            }
                        }
                    }
                    // Raised whether or not a filter was found, so bound quantity displays re-read
                    // the value.
                    OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationQuantity"));
                }

                #endregion

                #region Emission date

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.Date) == PreferredDataEnum.Date))
                {
                    // The preference view is fetched lazily and reused by the tomorrow branch
                    // further down. That branch queries the service again only if the view is
                    // still null.
                    ValidityStartDatePreferenceView validityStartDatePreferenceView = null;
                    bool proceed = true;

                    #region Deposit

                    // A DepositAndBlocked mode is kept as long as the deposit right check does not
                    // explicitly fail. The mode is recomputed only when the service returns a view
                    // whose Value is false. A null view leaves proceed false and keeps the blocked
                    // mode.
                    if (this._depositMode == DepositMode.DepositAndBlocked)
                    {
                        proceed = false;
                        ValidationView validationView = ProductOperationServiceManager.MyInstance.GetProductRight(
                            _currentContext.Login,
                            _currentContext.Shift,
                            _currentContext.Transaction,
                            _currentContext.ProductOperation,
                            ProductFunctionEnum.Deposit);

                        if (validationView != null && !validationView.Value)
                        {
                            proceed = true;
                        }
                    }

                    if (proceed)
                    {
                        // The old mode is remembered and the mode reset to None, then set to
                        // Deposit only if the preference asks for it. After this step the mode is
                        // either None or Deposit, and any blocked variant is dropped.
                        DepositMode depositMode = this._depositMode;                        
                        this._depositMode = DepositMode.None;
                        
                        if (validityStartDatePreferenceView == null)
                        {
                            validityStartDatePreferenceView = ProductOperationServiceManager.MyInstance.GetValidityStartDatePreference(
                                _currentContext.Login,
                                _currentContext.Shift,
                                _currentContext.Transaction,
                                _currentContext.ProductOperation);
                        }

                        if (validityStartDatePreferenceView != null)
                        {
                            if (validityStartDatePreferenceView.Deposit)
                            {
                                this._depositMode = DepositMode.Deposit;
                            }
                        }

                        // The product operation's Deposit flag and the pad are touched only when
                        // the mode changed. Example: the old mode is Deposit and the preference
                        // has no deposit, so the mode becomes None, Deposit is set to false and
                        // updatePad is set to true.
                        if (depositMode != this._depositMode)
                        {
                            updatePad = true;
                            _currentContext.ProductOperation.Deposit = (this._depositMode == DepositMode.Deposit || this._depositMode == DepositMode.DepositAndBlocked);
                        }
                    }

                    #endregion

                    // The start-date block is skipped when the service returns no filter or when
                    // the filter's DateType is BeginningTime.
                    DateAttributeTypeView dateAttributeTypeView = ProductOperationServiceManager.MyInstance.GetValidityStartDateFilter(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation);

                    if (dateAttributeTypeView != null && dateAttributeTypeView.DateType != DateAttributeTypeEnum.BeginningTime)
                    {
                        proceed = true;

                        // A blocked date mode keeps the last selected date while it lies within
                        // the filter's MinValue..MaxValue range. Example: the range is today to
                        // today+30 and the last selected date is yesterday, so the blocked date is
                        // dropped and recomputed.
                        if (this._dateMode == DateMode.SpecificDateAndBlocked || this._dateMode == DateMode.TomorrowAndBlocked)
                        {
                            proceed = false;

                            if (this._lastSelectedValidityStartDate < dateAttributeTypeView.MinValue ||
                                this._lastSelectedValidityStartDate > dateAttributeTypeView.MaxValue)
                            {                                
                                proceed = true;
                            }
                        }

                        if (proceed)
                        {
                            // The baseline is Today with today's date. A DateTime default value
                            // then replaces the date (time part removed) and picks the mode: today
                            // gives Today, tomorrow gives Tomorrow or Tomorrow2, and any other day
                            // gives SpecificDate. A non-DateTime default leaves the Today
                            // baseline.
                            DateMode dateMode = this._dateMode;
                            this._dateMode = DateMode.Today;
                            this._lastSelectedValidityStartDate = DateTime.Today;
                            if (dateAttributeTypeView.DefaultValue is DateTime)
                            {
                                this._lastSelectedValidityStartDate = ((DateTime)dateAttributeTypeView.DefaultValue).Date;
                                if (this._lastSelectedValidityStartDate == DateTime.Today)
                                {
                                    this._dateMode = DateMode.Today;
                                }
                                else if (this._lastSelectedValidityStartDate == DateTime.Today.AddDays(1))
                                {
                                    if (validityStartDatePreferenceView == null)
                                    {
                                        validityStartDatePreferenceView = ProductOperationServiceManager.MyInstance.GetValidityStartDatePreference(
                                            _currentContext.Login,
                                            _currentContext.Shift,
                                            _currentContext.Transaction,
                                            _currentContext.ProductOperation);
                                    }
                                    // Tomorrow2 is chosen only when the preference has a
                                    // TomorrowHour after midnight and the current time of day has
                                    // reached it. Example: TomorrowHour 18:00 and now 19:30 gives
                                    // Tomorrow2. At 17:00 it gives Tomorrow. A TomorrowHour at
                                    // 00:00 always gives Tomorrow.
                                    this._dateMode = (validityStartDatePreferenceView != null && validityStartDatePreferenceView.TomorrowHour.TimeOfDay > TimeSpan.Zero && DateTime.Now.TimeOfDay >= validityStartDatePreferenceView.TomorrowHour.TimeOfDay) ?
                                        DateMode.Tomorrow2 :
                                        DateMode.Tomorrow;
                                }
                                else
                                {
                                    this._dateMode = DateMode.SpecificDate;
                                }
                            }

                            // The pad is flagged only on a mode change. A new date that keeps the
                            // same mode, such as one SpecificDate replacing another, does not set
                            // updatePad.
                            if (dateMode != this._dateMode)
                            {
                                updatePad = true;
                            }
                        }
                    }

                    // The same local variable is reused for the start-time filter. This block is
                    // skipped when the filter is null or its DateType is Date.
                    dateAttributeTypeView = ProductOperationServiceManager.MyInstance.GetValidityStartTimeFilter(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation);

                    if (dateAttributeTypeView != null && dateAttributeTypeView.DateType != DateAttributeTypeEnum.Date)
                    {
                        proceed = true;

                        // A blocked time is kept while its time of day lies between the
                        // time-of-day parts of the filter's MinValue and MaxValue.
                        if (this._timeMode == TimeMode.SpecificTimeAndBlocked)
                        {
                            proceed = false;

                            if (this._lastSelectedValidityStartTime < dateAttributeTypeView.MinValue.TimeOfDay ||
                                this._lastSelectedValidityStartTime > dateAttributeTypeView.MaxValue.TimeOfDay)
                            {
                                proceed = true;
                            }
                        }

                        if (proceed)
                        {
                            TimeMode timeMode = this._timeMode;
                            this._timeMode = TimeMode.Now;
                            // The baseline is Now with the current time of day, which is
                            // overwritten when the filter supplies a DateTime default.
                            this._lastSelectedValidityStartTime = DateTime.Now.TimeOfDay;
                            if (dateAttributeTypeView.DefaultValue is DateTime)
                            {
                                this._lastSelectedValidityStartTime = ((DateTime)dateAttributeTypeView.DefaultValue).TimeOfDay;
                                // Because && binds tighter than ||, the mode becomes Now when
                                // either of two things holds. The first is a Tomorrow or
                                // TomorrowAndBlocked date mode together with a midnight default.
                                // The second is a default within one minute of the current time.
                                // Example: now 10:00:30 and default 10:00:00 differ by 0.5
                                // minutes, giving Now. A default of 11:00 gives SpecificTime. This
                                // reads _dateMode as just set by the date block above.
                                if ((this._dateMode == DateMode.Tomorrow || this._dateMode == DateMode.TomorrowAndBlocked) && this._lastSelectedValidityStartTime == TimeSpan.Zero ||
                                    Math.Abs((DateTime.Now.TimeOfDay - this._lastSelectedValidityStartTime).TotalMinutes) < 1)
                                {
                                    this._timeMode = TimeMode.Now;
                                }
                                else
                                {
                                    this._timeMode = TimeMode.SpecificTime;
                                }
                            }

                            // As with the date, the pad is flagged only when the time mode itself
                            // changes, not when only the stored time moves.
                            if (timeMode != this._timeMode)
                            {
                                updatePad = true;
                            }
                        }
                    }
                }

                #endregion

                #region Application id

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.DataCarrierMode) == PreferredDataEnum.DataCarrierMode))
                {
                    // The application id is cleared before the data carrier service updates the
                    // product operation, so a stale id is not left behind when the carrier
                    // supplies none.
                    _currentContext.ProductOperation.ApplicationId = null;
                    ValidationView validationView = DataCarrierServiceManager.MyInstance.UpdateProductOperationFromDataCarrier(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation,
                        null);

                    // Shows whatever validation result the data carrier update returned.
                    Torvozo.Application.HelperClass.ShowValidationViewMessage(this, validationView);                    
                }

                #endregion

                #region B2B-Customer

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.B2BCustomer) == PreferredDataEnum.B2BCustomer))
                {
                    // The third argument is true only for a targeted refresh that includes neither
                    // PriceCategory nor Product. Example: B2BCustomer alone gives true. None gives
                    // false. B2BCustomer | Product gives false.
                    SetCurrent(B2BCustomerServiceManager.MyInstance.GetPreferredB2BCustomer(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation),
                        this._currentContext,
                        preferredData != PreferredDataEnum.None &&
                        ((preferredData & PreferredDataEnum.PriceCategory) != PreferredDataEnum.PriceCategory) &&
                        ((preferredData & PreferredDataEnum.Product) != PreferredDataEnum.Product));
                }

                #endregion

                #region B2C-Customer

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.B2CCustomer) == PreferredDataEnum.B2CCustomer))
                {
                    // The preferred customer lookup yields a view whose Id is used to load the
                    // customer afresh. A null result clears the current B2C customer through the
                    // typed null overload.
                    B2CCustomerView b2cCustomerView = B2CCustomerServiceManager.MyInstance.GetPreferredB2CCustomer(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation);

                    if (b2cCustomerView != null)
                    {
                        SetCurrent(B2CCustomerServiceManager.MyInstance.GetB2CCustomer(
                            _currentContext.Login,
                            b2cCustomerView.Id));
                    }
                    else
                    {
                        SetCurrent((B2CCustomerView)null);
                    }
                }
                #endregion

                #region Currency

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.Currency) == PreferredDataEnum.Currency))
                {
                   // The currency id is overwritten only when a main currency is found. Otherwise
                   // the previous id stays.
                   CurrencyView mainCurrency = CurrencyServiceManager.MyInstance.GetMainCurrency(
                       _currentContext.Login);
                   if (mainCurrency != null)
                   {
                       _currentContext.ProductOperation.CurrencyId = mainCurrency.Id;
                   }
                }

                #endregion

                #region Catalog

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.Catalog) == PreferredDataEnum.Catalog))
                {
                    // Catalog, price category, product category, validity category and consumer
                    // category are applied in this order, each through SetCurrent with false. Each
                    // lookup receives the product operation as it stands at that point.
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredCatalog(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation),
                        false);
                }

                #endregion

                #region Price category

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.PriceCategory) == PreferredDataEnum.PriceCategory))
                {
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredPriceCategory(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation),
                        false);
                }

                #endregion

                #region Product category

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.ProductCategory) == PreferredDataEnum.ProductCategory))
                {
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredProductCategory(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation),
                        false);
                }
                
                #endregion

                #region Validity category

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.ValidityCategory) == PreferredDataEnum.ValidityCategory))
                {
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredValidityCategory(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation),
                        false);
                }
                
                #endregion

                #region Consumer category

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.ConsumerCategory) == PreferredDataEnum.ConsumerCategory))
                {
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredConsumerCategory(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation),
                        false);
                }

                #endregion

                #region Product

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.Product) == PreferredDataEnum.Product))
                {
                    // The product is applied last among the selection items, after all category
                    // preferences, and through the SetCurrent overload without the extra flag.
                    SetCurrent(ProductOperationServiceManager.MyInstance.GetPreferredProduct(
                        _currentContext.Login,
                        _currentContext.Shift,
                        _currentContext.Transaction,
                        _currentContext.ProductOperation));
                }

                #endregion

                #region Medium

                if (preferredData == PreferredDataEnum.None || ((preferredData & PreferredDataEnum.IssuingMediaType) == PreferredDataEnum.IssuingMediaType))
                {
                    // Blocked medium modes map to a medium type: KeycardAndBlocked keeps the Chip
                    // initial value, BarcodeAndBlocked gives Barcode and SwatchAndBlocked gives
                    // Transponder. The blocked choice is kept unless the service explicitly
                    // rejects that medium with a Value of false. A null validation view keeps it.
                    bool proceed = true;
                    #region Choosable ticket medium types

                    if (this._ticketMediumTypeMode == TicketMediumTypeMode.KeycardAndBlocked ||
                        this._ticketMediumTypeMode == TicketMediumTypeMode.BarcodeAndBlocked ||
                        this._ticketMediumTypeMode == TicketMediumTypeMode.SwatchAndBlocked)
                    {
                        proceed = false;

                        IssuingMediaTypeEnum issuingMediaType = IssuingMediaTypeEnum.Chip;

                        switch (this._ticketMediumTypeMode)
                        {
                            case TicketMediumTypeMode.BarcodeAndBlocked:
                                issuingMediaType = IssuingMediaTypeEnum.Barcode;
                                break;
                            case TicketMediumTypeMode.SwatchAndBlocked:
                                issuingMediaType = IssuingMediaTypeEnum.Transponder;
                                break;
                        }

                        ValidationView validationView = ProductOperationServiceManager.MyInstance.ValidatePreferredIssuingMediaType(
                            _currentContext.Login,
                            _currentContext.Shift,
                            _currentContext.Transaction,
                            _currentContext.ProductOperation,
                            issuingMediaType);

                        if (validationView != null && !validationView.Value)
                        {
                            proceed = true;
                        }
                    }

                    if (proceed)
                    {
                        ValidationView currentValidationView = null;
                        
                        // When the medium is recomputed, candidates are tried in a fixed order and
                        // the first one validated with a true Value wins: the service's preferred
                        // medium, then Chip, Barcode and Transponder. Each fallback runs only
                        // while currentValidationView is null or false.
                        IssuingMediaTypeEnum? preferredIssuingMediaType = ProductOperationServiceManager.MyInstance.GetPreferredIssuingMediaType(
                            _currentContext.Login,
                            _currentContext.Shift,
                            _currentContext.Transaction,
                            _currentContext.ProductOperation);

                        // A missing or None preference leaves currentValidationView null, which
                        // sends control straight to the Chip fallback.
                        if (preferredIssuingMediaType.HasValue && preferredIssuingMediaType.Value != IssuingMediaTypeEnum.None)
                        {
                            currentValidationView = ProductOperationServiceManager.MyInstance.ValidatePreferredIssuingMediaType(
                                _currentContext.Login,
                                _currentContext.Shift,
                                _currentContext.Transaction,
                                _currentContext.ProductOperation,
                                preferredIssuingMediaType.Value);
                            if (currentValidationView != null && currentValidationView.Value)
                            {                                
                                // For the accepted medium, nothing changes if the mode already
                                // matches it and the product operation already carries it, so
                                // updatePad stays false. Otherwise the mode is set to that medium,
                                // and the blocked variant is kept only if the current mode is the
                                // blocked variant of the same medium. Example: with
                                // BarcodeAndBlocked rejected and Chip valid, the mode becomes
                                // Keycard.
                                switch (preferredIssuingMediaType.Value)
                                {
                                    case IssuingMediaTypeEnum.Chip:
                                        if ((this._ticketMediumTypeMode == TicketMediumTypeMode.Keycard || this._ticketMediumTypeMode == TicketMediumTypeMode.KeycardAndBlocked) &&
                                            _currentContext.ProductOperation.PreferredIssuingMediaType == IssuingMediaTypeEnum.Chip)
                                        {
                                            break;
                                        }
                                        this._ticketMediumTypeMode = (this._ticketMediumTypeMode == TicketMediumTypeMode.KeycardAndBlocked)
                                            ? TicketMediumTypeMode.KeycardAndBlocked
                                            : TicketMediumTypeMode.Keycard;

                                        _currentContext.ProductOperation.PreferredIssuingMediaType = IssuingMediaTypeEnum.Chip;
                                        updatePad = true;
                                        break;
                                    case IssuingMediaTypeEnum.Barcode:
                                        if ((this._ticketMediumTypeMode == TicketMediumTypeMode.Barcode || this._ticketMediumTypeMode == TicketMediumTypeMode.BarcodeAndBlocked) &&
                                            _currentContext.ProductOperation.PreferredIssuingMediaType == IssuingMediaTypeEnum.Barcode)
                                        {
                                            break;
                                        }
                                        this._ticketMediumTypeMode = (this._ticketMediumTypeMode == TicketMediumTypeMode.BarcodeAndBlocked)
                                            ? TicketMediumTypeMode.BarcodeAndBlocked
                                            : TicketMediumTypeMode.Barcode;

                                        _currentContext.ProductOperation.PreferredIssuingMediaType = IssuingMediaTypeEnum.Barcode;
                                        updatePad = true;
                                        break;
                                    case IssuingMediaTypeEnum.Transponder:
                                        if ((this._ticketMediumTypeMode == TicketMediumTypeMode.Swatch || this._ticketMediumTypeMode == TicketMediumTypeMode.SwatchAndBlocked) &&
                                            _currentContext.ProductOperation.PreferredIssuingMediaType == IssuingMediaTypeEnum.Transponder)
                                        {
                                            break;
                                        }
                                        this._ticketMediumTypeMode = (this._ticketMediumTypeMode == TicketMediumTypeMode.SwatchAndBlocked)
                                            ? TicketMediumTypeMode.SwatchAndBlocked
                                            : TicketMediumTypeMode.Swatch;

                                        _currentContext.ProductOperation.PreferredIssuingMediaType = IssuingMediaTypeEnum.Transponder;
                                        updatePad = true;
                                        break;
                                }
                            }
                        }

                        // Chip fallback. It skips the assignment when the mode and the product
                        // operation already agree on Chip.
                        if (currentValidationView == null || !currentValidationView.Value)
                        {
                            currentValidationView = ProductOperationServiceManager.MyInstance.ValidatePreferredIssuingMediaType(
                                _currentContext.Login,
                                _currentContext.Shift,
                                _currentContext.Transaction,
                                _currentContext.ProductOperation,
                                IssuingMediaTypeEnum.Chip);

                            if (currentValidationView != null && currentValidationView.Value)
                            {
                                if ((this._ticketMediumTypeMode != TicketMediumTypeMode.Keycard && this._ticketMediumTypeMode != TicketMediumTypeMode.KeycardAndBlocked) ||
                                    _currentContext.ProductOperation.PreferredIssuingMediaType != IssuingMediaTypeEnum.Chip)
                                {
                                    this._ticketMediumTypeMode = (this._ticketMediumTypeMode == TicketMediumTypeMode.KeycardAndBlocked)
                                            ? TicketMediumTypeMode.KeycardAndBlocked
                                            : TicketMediumTypeMode.Keycard;

                                    _currentContext.ProductOperation.PreferredIssuingMediaType = IssuingMediaTypeEnum.Chip;
                                    updatePad = true;
                                }
                            }
                        }

                        // Barcode fallback. It is reached only when neither the preferred medium
                        // nor Chip validated.
                        if (currentValidationView == null || !currentValidationView.Value)
                        {
                            currentValidationView = ProductOperationServiceManager.MyInstance.ValidatePreferredIssuingMediaType(
                                _currentContext.Login,
                                _currentContext.Shift,
                                _currentContext.Transaction,
                                _currentContext.ProductOperation,
                                IssuingMediaTypeEnum.Barcode);

                            if (currentValidationView != null && currentValidationView.Value)
                            {
                                if ((this._ticketMediumTypeMode != TicketMediumTypeMode.Barcode && this._ticketMediumTypeMode != TicketMediumTypeMode.BarcodeAndBlocked) ||
                                    _currentContext.ProductOperation.PreferredIssuingMediaType != IssuingMediaTypeEnum.Barcode)
                                {
                                    this._ticketMediumTypeMode = (this._ticketMediumTypeMode == TicketMediumTypeMode.BarcodeAndBlocked)
                                            ? TicketMediumTypeMode.BarcodeAndBlocked
                                            : TicketMediumTypeMode.Barcode;

                                    _currentContext.ProductOperation.PreferredIssuingMediaType = IssuingMediaTypeEnum.Barcode;
                                    updatePad = true;
                                }
                            }
                        }

                        // Transponder fallback, the last candidate. If it also fails, the mode and
                        // the product operation's medium stay as they were.
                        if (currentValidationView == null || !currentValidationView.Value)
                        {
                            currentValidationView = ProductOperationServiceManager.MyInstance.ValidatePreferredIssuingMediaType(
                                _currentContext.Login,
                                _currentContext.Shift,
                                _currentContext.Transaction,
                                _currentContext.ProductOperation,
                                IssuingMediaTypeEnum.Transponder);

                            if (currentValidationView != null && currentValidationView.Value)
                            {
                                if ((this._ticketMediumTypeMode != TicketMediumTypeMode.Swatch && this._ticketMediumTypeMode != TicketMediumTypeMode.SwatchAndBlocked) ||
                                    _currentContext.ProductOperation.PreferredIssuingMediaType != IssuingMediaTypeEnum.Transponder)
                                {
                                    this._ticketMediumTypeMode = (this._ticketMediumTypeMode == TicketMediumTypeMode.SwatchAndBlocked)
                                            ? TicketMediumTypeMode.SwatchAndBlocked
                                            : TicketMediumTypeMode.Swatch;

                                    _currentContext.ProductOperation.PreferredIssuingMediaType = IssuingMediaTypeEnum.Transponder;
                                    updatePad = true;
                                }
                            }
                        }
                    }
                    // Frontal feeding is switched off whenever this section is selected, even when
                    // a blocked medium was kept and no candidate was tried.
                    if (this._frontalFeedingMode == FrontalFeedingMode.FrontalFeeding)
                    {
                        this._frontalFeedingMode = FrontalFeedingMode.None;
                        this._currentContext.ProductOperation.ForceManualFeed = false;
                        updatePad = true;
                    }
                    #endregion                    
                }
                #endregion

                // The single pad redraw for every change collected above.
                if (updatePad)
                {
                    this.UpdateActionPad();
                }
            }
            finally
            {
                // Pairs with the entry trace and runs even when a section throws.
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodInfo.GetCurrentMethod(), preferredData.ToString());
                }
            }
        }

        #endregion

        #region Feature: Update data based on ProductOperationView

        /// <summary>
        /// Only acts when a current product operation exists. Most fields are carried over from the
        /// current operation, VariableValue restarts at 0, and the new object then replaces the
        /// context's operation. Quantity, date and medium, together with deposit, which lives in
        /// the date section, are then re-derived from preferences, so the copied quantity is
        /// overwritten. UpdateCurrentOperation runs last so it sees the refreshed values.
        /// </summary>
        private void CreateNewCurrentProductOperation()
        {
            if (_currentContext.ProductOperation != null)
            {
                ProductOperationView newProductOperation = new ProductOperationView();

                if (CurrentOperationTypeIsSale)
                {
                    newProductOperation.Type = ProductOperationTypeEnum.Sale;
                }
                else
                {
                    newProductOperation.Type = ProductOperationTypeEnum.Refund;
                }

                newProductOperation.Amount = _currentContext.ProductOperation.Amount;
                newProductOperation.ApplicationId = _currentContext.ProductOperation.ApplicationId;
                newProductOperation.B2CCustomerId = _currentContext.ProductOperation.B2CCustomerId;
                newProductOperation.CatalogId = _currentContext.ProductOperation.CatalogId;
                newProductOperation.ConsumerCategoryId = _currentContext.ProductOperation.ConsumerCategoryId;
                newProductOperation.CurrencyId = _currentContext.ProductOperation.CurrencyId;
                newProductOperation.DataCarrierId = _currentContext.ProductOperation.DataCarrierId;
                newProductOperation.Deposit = _currentContext.ProductOperation.Deposit;
                newProductOperation.ForceManualFeed = _currentContext.ProductOperation.ForceManualFeed;
                newProductOperation.MainProductOperationId = _currentContext.ProductOperation.MainProductOperationId;
                newProductOperation.NoUnitPrice = _currentContext.ProductOperation.NoUnitPrice;
                newProductOperation.NoValidityEndDate = _currentContext.ProductOperation.NoValidityEndDate;
                newProductOperation.OrderVoucher = _currentContext.ProductOperation.OrderVoucher;
                newProductOperation.PreferredIssuingMediaType = _currentContext.ProductOperation.PreferredIssuingMediaType;
                newProductOperation.PriceCategoryId = _currentContext.ProductOperation.PriceCategoryId;
                newProductOperation.PrimaryShortStringRepresentation = _currentContext.ProductOperation.PrimaryShortStringRepresentation;
                newProductOperation.ProductCategoryId = _currentContext.ProductOperation.ProductCategoryId;
                newProductOperation.ProductId = _currentContext.ProductOperation.ProductId;
                newProductOperation.Quantity = _currentContext.ProductOperation.Quantity;
                newProductOperation.QuantityPerMainProduct = _currentContext.ProductOperation.QuantityPerMainProduct;
                newProductOperation.SecondaryShortStringRepresentation = _currentContext.ProductOperation.SecondaryShortStringRepresentation;
                newProductOperation.SourceId = _currentContext.ProductOperation.SourceId;
                newProductOperation.SourceParameterIds = _currentContext.ProductOperation.SourceParameterIds;
                newProductOperation.StringRepresentation = _currentContext.ProductOperation.StringRepresentation;
                newProductOperation.Type = _currentContext.ProductOperation.Type;
                newProductOperation.UnitPrice = _currentContext.ProductOperation.UnitPrice;
                newProductOperation.ValidityCategoryId = _currentContext.ProductOperation.ValidityCategoryId;
                newProductOperation.ValidityEndDate = _currentContext.ProductOperation.ValidityEndDate;
                newProductOperation.ValidityStartDate = _currentContext.ProductOperation.ValidityStartDate;
                // The variable value is not carried over and starts at zero for each new
                // operation.
                newProductOperation.VariableValue = 0;

                // The replacement must happen before the refresh, because
                // UpdateContextWithPreferredData reads and writes
                // _currentContext.ProductOperation.
                _currentContext.ProductOperation = newProductOperation;

                // This targeted refresh leaves the operation type, pads, customers, categories,
                // product and currency as copied.
                this.UpdateContextWithPreferredData(
                    PreferredDataEnum.Quantity |
                    PreferredDataEnum.Date |
                    PreferredDataEnum.IssuingMediaType);

                UpdateCurrentOperation();
            }
        }

        #endregion

        #region Function: Trasaction related display

        /// <summary>
        /// Rebuilds from scratch on each call. A new dictionary and a new BindingList are created
        /// and the balance restarts at 0, so operations no longer in the transaction disappear from
        /// the display.
        /// </summary>
        private void UpdateOperationsToShowWithTransactionData()
        {
            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodInfo.GetCurrentMethod());
            }
            try
            {
                this._transactionAmountInMainCurrency = 0;
                this._operations = new Dictionary<string, Operation>();
                this._operationsToDisplay = new BindingList<Operation>();
                Operation operationToDisplay = null;

                // Both operation lists are fetched before the transaction is checked. Nothing is
                // added to the display when the context has no transaction.
                ProductOperationView[] productOperationViews = TransactionServiceManager.MyInstance.GetProductOperations(
                    _currentContext.Login,
                    _currentContext.Shift,
                    _currentContext.Transaction);

                this.Cursor = Cursors.WaitCursor;

                if (_currentContext.Transaction != null)
                {
                    if (productOperationViews != null)
                    {
                        foreach (ProductOperationView productOperation in productOperationViews)
                        {
                            // Operations that convert to null, or that have a null Identifier, are
                            // skipped. For duplicate identifiers only the first one is shown and
                            // counted.
                            operationToDisplay = HelperClass.ProductOperationViewToOperation(_currentContext, productOperation);

                            if (operationToDisplay != null)
                            {
                                if (operationToDisplay.Identifier != null)
                                {
                                    if (!_operations.ContainsKey(operationToDisplay.Identifier))
                                    {
                                        _operations.Add(operationToDisplay.Identifier, operationToDisplay);
                                        this._operationsToDisplay.Add(operationToDisplay);

                                        // Order vouchers are listed but left out of the balance.
                                        // Refunds subtract and all other types add. Example: sale
                                        // 50, refund 20 and voucher 10 give 30.
                                        if (!productOperation.OrderVoucher)
                                        {
                                            _transactionAmountInMainCurrency += (productOperation.Type == ProductOperationTypeEnum.Refund ? -1 : +1) * productOperation.Amount;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                PaymentOperationView[] PaymentOperationViews = TransactionServiceManager.MyInstance.GetPaymentOperations(
                    _currentContext.Login,
                    _currentContext.Shift,
                    _currentContext.Transaction);

                if (_currentContext.Transaction != null)
                {
                    if (PaymentOperationViews != null && PaymentOperationViews.Length > 0)
                    {
                        foreach (PaymentOperationView paymentOperationView in PaymentOperationViews)
                        {
                            operationToDisplay = HelperClass.PaymentOperationViewToOperation(_currentContext.Login, _currentContext.Transaction, paymentOperationView);

                            if (operationToDisplay != null && operationToDisplay.Identifier != null && _operations != null && !_operations.ContainsKey(operationToDisplay.Identifier))
                            {
                                _operations.Add(operationToDisplay.Identifier, operationToDisplay);
                                this._operationsToDisplay.Add(operationToDisplay);

                                // Payments reduce the balance by their main-currency amount plus
                                // their difference amount. Example: continuing from 30, a payment
                                // of 25 with a difference of 5 brings the balance to 0.
                                _transactionAmountInMainCurrency -= (paymentOperationView.AmountInMainCurrency + paymentOperationView.AmountDifferenceInMainCurrency);
                            }
                        }
                    }
                }

                // Because && binds tighter than ||, B2B is enabled in two cases: both lists are
                // null or empty, or there is at least one product or payment operation while
                // _showTransactionEnd is set. Operations present without _showTransactionEnd
                // disable it.
                if ((productOperationViews == null || productOperationViews.Length == 0) &&
                    (PaymentOperationViews == null || PaymentOperationViews.Length == 0) || ((productOperationViews != null && productOperationViews.Length > 0) && 
                    this._showTransactionEnd) || PaymentOperationViews != null && PaymentOperationViews.Length > 0 && 
                    this._showTransactionEnd)
                {
                    this._b2bEnabled = true;
                }
                else
                {
                    this._b2bEnabled = false;
                }

                // Operations is announced first, then the order voucher and enabled actions are
                // updated, and the amount is announced last, after the new balance is final.
                OnPropertyChanged(new PropertyChangedEventArgs("Operations"));
                UpdateCurrentOperationOrderVoucher();                    
                UpdateEnabledActions(false);
                OnPropertyChanged(new PropertyChangedEventArgs("TransactionAmountValue"));
                this.Cursor = Cursors.Default;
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

        #region Code for secondary source

        /// <summary>
        /// Internal entry point that lets other classes in the assembly raise the secondary window
        /// request through OnSecondaryWindowRequired.
        /// </summary>
        internal void ShowSecondaryWindow(SecondaryWindowEventArgs e)
        {
            OnSecondaryWindowRequired(e);
        }

        #endregion
    }
}
