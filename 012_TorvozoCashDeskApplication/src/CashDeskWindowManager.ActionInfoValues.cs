/*
 * Works out how each action pad button looks from the window manager's current selection: its
 * text, font, pressed state and blocked state. Four private methods each switch on
 * actionInfo.Action and read shared instance fields: the B2C and B2B customer, catalog, the
 * categories, the product, and the date, time, deposit, ticket medium and frontal feeding modes.
 * They read that state without changing it. The one exception is that the font method creates a
 * bold font once and caches it in _cashDeskPadBoldFont. Each method returns a neutral value for a
 * null action and, when method call tracking is on, traces its entry and exit with the action
 * name.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;

using Torvozo.Helpers;
using Torvozo.Services;
using Torvozo.CashDeskServices;
using Torvozo.CashDeskPresentationLayer;

#endregion Using

namespace Torvozo.CashDeskApplication
{
    /// <summary>
    /// Implements the CashDeskWindowManager.
    /// </summary>
    internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
    {
        #region Private Methods

        /// <summary>
        /// Gets the text of the specified <see cref="ActionInfoView"/>.
        /// </summary>
        /// <param name="actionInfo">The @ActionInfoView specifying the requested action.</param>
        /// <returns>A string representing the text of the requested action.</returns>
        private String GetActionInfoTextValue(ActionInfoView actionInfo)
        {
            // The finally block below reads actionInfo.Action, so this null check has to stay
            // ahead of the try; a null argument returns null without any trace entry.
            if (actionInfo == null) { return null; }

            if (TraceHelper.UseMethodCallTracking)
            {
                // The action name is passed along, so trace output shows which button's text was
                // asked for.
                TraceHelper.TraceMethodEntered(MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
            }
            // The try/finally makes the exit trace run for every return inside the switch, and
            // also when the family service lookup throws.
            try
            {
                // Covered actions return String.Empty when nothing is selected, so an empty result
                // means "known action, no selection". The null returned after the switch means the
                // action has no text here at all.
                switch (actionInfo.Action)
                {
                    case ActionPadActionEnum.SelectB2CCustomer:
                        return _b2cCustomer != null ? _b2cCustomer.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectFamily:
                        // The family is fetched through the service on every call, using the
                        // current login. The lookup is skipped when there is no B2C customer or
                        // its FamilyId is null or empty, and the text is then empty.
                        FamilyView family = _b2cCustomer != null && !String.IsNullOrEmpty(_b2cCustomer.FamilyId) ?
                            FamilyServiceManager.MyInstance.GetFamily(_currentContext.Login, _b2cCustomer.FamilyId) : null;
                        return family != null ? family.StringRepresentation : String.Empty;

                    case ActionPadActionEnum.SelectB2BCustomer:
                        return _b2bCustomer != null ? _b2bCustomer.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectCatalog:
                        return _catalog != null ? _catalog.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectPriceCategory:
                        return _priceCategory != null ? _priceCategory.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectProductCategory:
                        return _productCategory != null ? _productCategory.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectValidityCategory:
                        return _validityCategory != null ? _validityCategory.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectConsumerCategory:
                        return _consumerCategory != null ? _consumerCategory.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectProduct:
                        return _product != null ? _product.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectTicketProduct:
                        // The three typed product actions show the product only when its Type
                        // matches. For example, with a TopUp product selected, SelectTicketProduct
                        // yields String.Empty while SelectTopUpProduct yields the product text.
                        return _product != null && _product.Type == ProductTypeEnum.Ticket ? _product.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectTopUpProduct:
                        return _product != null && _product.Type == ProductTypeEnum.TopUp ? _product.ToString() : String.Empty;

                    case ActionPadActionEnum.SelectOtherProduct:
                        return _product != null && _product.Type == ProductTypeEnum.OtherProduct ? _product.ToString() : String.Empty;

                    case ActionPadActionEnum.Tomorrow:
                        // Both the plain and the "AndBlocked" mode count as active; the date is
                        // formatted with ToShortDateString, which follows the current culture.
                        return _dateMode == DateMode.Tomorrow || _dateMode == DateMode.TomorrowAndBlocked ? _lastSelectedValidityStartDate.ToShortDateString() : String.Empty;

                    case ActionPadActionEnum.SpecificDate:
                        return _dateMode == DateMode.SpecificDate || _dateMode == DateMode.SpecificDateAndBlocked ? _lastSelectedValidityStartDate.ToShortDateString() : String.Empty;

                    case ActionPadActionEnum.SpecificTime:
                        // The time text comes from _lastSelectedValidityStartTime.ToString() and
                        // is shown only while one of the two SpecificTime modes is set.
                        return _timeMode == TimeMode.SpecificTime || _timeMode == TimeMode.SpecificTimeAndBlocked ? _lastSelectedValidityStartTime.ToString() : String.Empty;

                    // Actions not listed above fall through to the null result after the switch.
                    default:
                        break;
                }

                // Unknown text
                return null;
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
                }
            }
        }

        /// <summary>
        /// Gets the font of the specified <see cref="ActionInfoView"/>.
        /// </summary>
        /// <param name="actionInfo">The @ActionInfoView specifying the requested action.</param>
        /// <returns>A <see cref="Font"/> representing the font of the requested action.</returns>
        private Font GetActionInfoFontValue(ActionInfoView actionInfo)
        {
            if (actionInfo == null) { return null; }

            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
            }
            try
            {
                // handled marks actions this method supplies a font for, and isBold marks those
                // with an active selection; both start false so unlisted actions end with a null
                // font.
                Boolean handled = false;
                Boolean isBold = false;
                switch (actionInfo.Action)
                {
                    case ActionPadActionEnum.SelectB2CCustomer:
                        // For selection actions handled is always true, so they get the regular
                        // pad font when nothing is selected instead of null.
                        handled = true;
                        isBold = _b2cCustomer != null;
                        break;

                    case ActionPadActionEnum.SelectFamily:
                        handled = true;
                        // This is the same family lookup as in the text method, so text and
                        // boldness agree for a given customer.
                        FamilyView family = _b2cCustomer != null && !String.IsNullOrEmpty(_b2cCustomer.FamilyId) ?
                            FamilyServiceManager.MyInstance.GetFamily(_currentContext.Login, _b2cCustomer.FamilyId) : null;
                        isBold = family != null;
                        break;

                    case ActionPadActionEnum.SelectB2BCustomer:
                        handled = true;
                        isBold = _b2bCustomer != null;
                        break;

                    case ActionPadActionEnum.SelectCatalog:
                        handled = true;
                        isBold = _catalog != null;
                        break;

                    case ActionPadActionEnum.SelectPriceCategory:
                        handled = true;
                        isBold = _priceCategory != null;
                        break;

                    case ActionPadActionEnum.SelectProductCategory:
                        handled = true;
                        isBold = _productCategory != null;
                        break;

                    case ActionPadActionEnum.SelectValidityCategory:
                        handled = true;
                        isBold = _validityCategory != null;
                        break;

                    case ActionPadActionEnum.SelectConsumerCategory:
                        handled = true;
                        isBold = _consumerCategory != null;
                        break;

                    case ActionPadActionEnum.SelectProduct:
                        handled = true;
                        isBold = _product != null;
                        break;

                    case ActionPadActionEnum.SelectTicketProduct:
                        handled = true;
                        // Boldness follows the same type match as the text, so only the button
                        // whose type matches the selected product turns bold.
                        isBold = _product != null && _product.Type == ProductTypeEnum.Ticket;
                        break;

                    case ActionPadActionEnum.SelectTopUpProduct:
                        handled = true;
                        isBold = _product != null && _product.Type == ProductTypeEnum.TopUp;
                        break;

                    case ActionPadActionEnum.SelectOtherProduct:
                        handled = true;
                        isBold = _product != null && _product.Type == ProductTypeEnum.OtherProduct;
                        break;

                    case ActionPadActionEnum.Tomorrow:
                        // For date and time actions handled equals the active state. For example,
                        // with _dateMode other than Tomorrow or TomorrowAndBlocked, Tomorrow gets
                        // a null font rather than the regular one.
                        handled = _dateMode == DateMode.Tomorrow || _dateMode == DateMode.TomorrowAndBlocked;
                        isBold = handled;
                        break;

                    case ActionPadActionEnum.SpecificDate:
                        handled = _dateMode == DateMode.SpecificDate || _dateMode == DateMode.SpecificDateAndBlocked;
                        isBold = handled;
                        break;

                    case ActionPadActionEnum.SpecificTime:
                        handled = _timeMode == TimeMode.SpecificTime || _timeMode == TimeMode.SpecificTimeAndBlocked;
                        isBold = handled;
                        break;
                }

                // Three outcomes: handled and bold gives the bold font, handled and not bold gives
                // the pad font, and not handled gives null.
                if (handled)
                {
                    if (isBold)
                    {
                        // The bold font is built once from CashDeskPad.Font and reused on later
                        // calls. It keeps the face and size the pad font had when it was first
                        // created.
                        if (_cashDeskPadBoldFont == null)
                        {
                            _cashDeskPadBoldFont = new Font(CashDeskPad.Font, FontStyle.Bold);
                        }
                        return _cashDeskPadBoldFont;
                    }
                    // A handled action with no active selection is drawn in the pad's regular
                    // font.
                    return CashDeskPad.Font;
                    
                }

                // Unknown font
                return null;
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
                }
            }
        }

        /// <summary>
        /// Gets the pressed state of the specified <see cref="ActionInfoView"/>.
        /// </summary>
        /// <param name="actionInfo">The @ActionInfoView specifying the requested action.</param>
        /// <returns>A <see cref="Boolean"/> value representing the pressed state of the requested action.</returns>
        private Boolean GetActionInfoPressedValue(ActionInfoView actionInfo)
        {
            // A null action counts as not pressed, and no trace is written.
            if (actionInfo == null) { return false; }

            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
            }
            try
            {
                switch (actionInfo.Action)
                {
                    // Card, tariff and benefit buttons for B2C all show pressed whenever any B2C
                    // customer is selected, whichever one it is.
                    case ActionPadActionEnum.SelectB2CCustomerByCard:
                    case ActionPadActionEnum.SelectTariff:
                    case ActionPadActionEnum.SelectBenefit:
                        return _b2cCustomer != null;

                    case ActionPadActionEnum.SelectB2BCustomerByCard:
                    case ActionPadActionEnum.SelectB2BTariff:
                    case ActionPadActionEnum.SelectB2BBenefit:
                        // When the action lists ReferenceIds, it is pressed only if the selected
                        // B2B customer's Id is among them. For example, with ReferenceIds { "A",
                        // "B" }, customer "B" gives true, customer "C" gives false, and no
                        // customer gives false. An absent or empty list presses it for any B2B
                        // customer.
                        if (actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0)
                        {
                            if (_b2bCustomer == null)
                            {
                                return false;
                            }
                            // The array is copied into a list only to use Contains, which compares
                            // the strings case-sensitively.
                            List<String> referenceIds = new List<String>(actionInfo.ReferenceIds);
                            return referenceIds.Contains(_b2bCustomer.Id);
                        }
                        else
                        {
                            return _b2bCustomer != null;
                        }

                    case ActionPadActionEnum.Tomorrow:
                        // Pressed covers both the plain and the blocked mode, matching the text
                        // and font methods for the same actions.
                        return _dateMode == DateMode.Tomorrow || _dateMode == DateMode.TomorrowAndBlocked;

                    case ActionPadActionEnum.SpecificDate:
                        return _dateMode == DateMode.SpecificDate || _dateMode == DateMode.SpecificDateAndBlocked;

                    case ActionPadActionEnum.SpecificTime:
                        return _timeMode == TimeMode.SpecificTime || _timeMode == TimeMode.SpecificTimeAndBlocked;

                    case ActionPadActionEnum.SelectDeposit:
                        return _depositMode == DepositMode.Deposit || _depositMode == DepositMode.DepositAndBlocked;

                    case ActionPadActionEnum.SelectContextCancelProductOperationDataCarrier:
                        // This reads through _currentContext.ProductOperation, so it expects a
                        // product operation to be set; it is pressed when that operation names a
                        // data carrier.
                        return !String.IsNullOrEmpty(_currentContext.ProductOperation.DataCarrierId);

                    case ActionPadActionEnum.SelectPanelH:
                        // The H panel button mirrors the login mode of the current context.
                        return _currentContext.Login.LoginMode == LoginModeEnum.H;

                    case ActionPadActionEnum.Keycard:
                        // Keycard, Barcode and Swatch all read the single _ticketMediumTypeMode
                        // field, so at most one of the three is pressed at any time.
                        return _ticketMediumTypeMode == TicketMediumTypeMode.Keycard || _ticketMediumTypeMode == TicketMediumTypeMode.KeycardAndBlocked;

                    case ActionPadActionEnum.Barcode:
                        return _ticketMediumTypeMode == TicketMediumTypeMode.Barcode || _ticketMediumTypeMode == TicketMediumTypeMode.BarcodeAndBlocked;

                    case ActionPadActionEnum.Swatch:
                        return _ticketMediumTypeMode == TicketMediumTypeMode.Swatch || _ticketMediumTypeMode == TicketMediumTypeMode.SwatchAndBlocked;

                    case ActionPadActionEnum.FrontalFeed:
                        // Frontal feed counts as pressed in both its plain and its blocked mode.
                        return _frontalFeedingMode == FrontalFeedingMode.FrontalFeeding || _frontalFeedingMode == FrontalFeedingMode.FrontalFeedingAndBlocked;

                    default:
                        // Every other action is reported as not pressed.
                        return false;
                }
            }
            finally
            {
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
                }
            }
        }

        /// <summary>
        /// Gets the blocked state of the specified <see cref="ActionInfoView"/>.
        /// </summary>
        /// <param name="actionInfo">The @ActionInfoView specifying the requested action.</param>
        /// <returns>A <see cref="Boolean"/> value representing the blocked state of the requested action.</returns>
        private Boolean GetActionInfoBlockedValue(ActionInfoView actionInfo)
        {
            // A null action counts as not blocked, and no trace is written.
            if (actionInfo == null) { return false; }

            if (TraceHelper.UseMethodCallTracking)
            {
                TraceHelper.TraceMethodEntered(MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
            }
            try
            {
                // Only the "AndBlocked" variants count here. For every case in this switch, the
                // same mode also makes GetActionInfoPressedValue return true, so a blocked button
                // is always shown pressed as well.
                switch (actionInfo.Action)
                {
                    case ActionPadActionEnum.Tomorrow:
                        return _dateMode == DateMode.TomorrowAndBlocked;

                    case ActionPadActionEnum.SpecificDate:
                        return _dateMode == DateMode.SpecificDateAndBlocked;

                    case ActionPadActionEnum.SpecificTime:
                        return _timeMode == TimeMode.SpecificTimeAndBlocked;

                    case ActionPadActionEnum.SelectDeposit:
                        return _depositMode == DepositMode.DepositAndBlocked;

                    case ActionPadActionEnum.Keycard:
                        // Blocking is tracked per medium through the same single mode field, so at
                        // most one medium button can be blocked at a time.
                        return _ticketMediumTypeMode == TicketMediumTypeMode.KeycardAndBlocked;

                    case ActionPadActionEnum.Barcode:
                        return _ticketMediumTypeMode == TicketMediumTypeMode.BarcodeAndBlocked;

                    case ActionPadActionEnum.Swatch:
                        return _ticketMediumTypeMode == TicketMediumTypeMode.SwatchAndBlocked;

                    case ActionPadActionEnum.FrontalFeed:
                        return _frontalFeedingMode == FrontalFeedingMode.FrontalFeedingAndBlocked;

                    default:
                        // Selection actions such as customers or products are never blocked by
                        // this method.
                        return false;
                }
            }
            finally
            {
                // The exit trace mirrors the entry trace and also runs when the switch throws.
                if (TraceHelper.UseMethodCallTracking)
                {
                    TraceHelper.TraceMethodLeft(MethodBase.GetCurrentMethod(), actionInfo.Action.ToString());
                }
            }
        }

        #endregion // Private Methods
    }
}
