/*
 * Static glue between the cash desk window manager and its controls. For the action pad, it
 * reaches the manager's non-public methods by name through reflection, and it walks nested
 * controls to find buttons. Panels built for lists of objects carry their action enum in Tag,
 * which is how later calls find and dispose them. Typed numbers are built one key at a time as
 * strings, using the current culture's decimal separator. Operation views become rows with
 * formatted amounts. Message boxes and report windows are requested by raising events on a window
 * manager, and any answer is read back from the event arguments afterwards.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.Internationalization;
using Torvozo.Services;
using TorvoZo.Windows.Forms;
using LoginView = Torvozo.CashDeskServices.LoginView;

namespace Torvozo.CashDeskApplication
{
    /// <summary>
    /// The helpers of the cash desk: the action pad (built from the server's pads, its buttons run
    /// and refreshed through the cash desk manager's DoAction and GetActionInfo*Value methods),
    /// the keys of numbers, the rows of the transaction list, the headers of the configuration
    /// dialogs, the message boxes and report windows asked of a window manager.
    /// </summary>
    internal static class HelperClass
    {
        /// <summary>
        /// FindMessage pairs this domain with a LocalizationEnum member's integer value, so a
        /// text's number is its member's position.
        /// </summary>
        private const int _cLocalizationDomain = 1;

        /// <summary>
        /// Positions run from 0 to 4, from LocalConfigurationHeader through Back; reordering the
        /// members changes which text each one fetches.
        /// </summary>
        private enum LocalizationEnum
        {
            LocalConfigurationHeader,
            GeneralConfigurationHeader,
            CashDeskConfigurationHeader,
            Invoice,
            Back,
        }

        private static string FindMessage(LocalizationEnum localizationNumber)
        {
            return LocalizedText.MyInstance.GetLocalizedText(MyLocalization.MdbFileName, _cLocalizationDomain, (int)localizationNumber);
        }

        internal enum ActionPadTypeToComputeEnum { BigSizeActionPad }

        /// <summary>
        /// The values are separate bits so that aspects combine: Text|Pressed is 5, and All (31) is
        /// 1+2+4+8+16, every aspect at once.
        /// </summary>
        [Flags]
        internal enum UpdateActionPadButtonsEnum { Text = 1, Font = 2, Pressed = 4, Blocked = 8, Enabled = 16, All = 31 }

        internal static class ConvertArray<T>
        {
            /// <summary>
            /// A null array stays null. Each view is cast to T while ToArray runs, so a view not of
            /// type T throws InvalidCastException.
            /// </summary>
            internal static T[] FromArray(BaseView[] views)
            {
                return views == null ? null : views.Cast<T>().ToArray();
            }
        }

        #region Action pad

        /// <summary>
        /// The name must match exactly one non-public instance method of CashDeskWindowManager. The
        /// result comes back boxed, so callers cast it to the type that method returns. An
        /// exception thrown inside the method arrives wrapped in a TargetInvocationException.
        /// </summary>
        private static object Call(CashDeskWindowManager manager, string method, params object[] arguments)
        {
            return typeof(CashDeskWindowManager).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(manager, arguments);
        }

        /// <summary>
        /// Depth-first and lazy: a button is yielded before any buttons nested inside it, and every
        /// level of child controls is searched.
        /// </summary>
        private static IEnumerable<ActionButton> Buttons(Control control)
        {
            foreach (Control child in control.Controls)
            {
                if (child is ActionButton)
                    yield return (ActionButton)child;
                foreach (ActionButton button in Buttons(child))
                    yield return button;
            }
        }

        /// <summary>Back to the start panel: from a panel of objects, or the pad's own return buttons.</summary>
        private static bool IsReturn(ActionPadActionEnum action)
        {
            // The name test is ordinal, so case counts. Any member whose name begins with "Return"
            // counts as a return, and ReturnActionPad passes both tests.
            return action == ActionPadActionEnum.ReturnActionPad || action.ToString().StartsWith("Return", StringComparison.Ordinal);
        }

        /// <summary>
        /// Runs the action of a pad button. The pad's own moves are done here (back to the start
        /// panel, to the favourites, to a panel by its id; closing the window); every other action
        /// goes to the manager's DoAction, the button telling whether a second press blocks a mode.
        /// A key of the quantity, which DoAction leaves to its caller, is the key pressed. A button
        /// of a panel of objects brings the start panel back.
        /// </summary>
        internal static bool DoActionGeneric(LoginView login, CashDeskWindowManager manager, ActionPad actionPad, ActionButton actionButton)
        {
            // A button whose ActionInfo is not an ActionInfoView does nothing and reports false.
            ActionInfoView actionInfo = actionButton.ActionInfo as ActionInfoView;
            if (actionInfo == null)
                return false;
            // The parent is taken before any panel switch, so the panel of objects can still be
            // disposed at the end.
            Control panel = actionButton.Parent;
            // Closing returns at once and skips the panel handling below.
            if (actionInfo.Action == ActionPadActionEnum.CloseApplication)
            {
                manager.OnCloseWindowRequired(EventArgs.Empty);
                return true;
            }
            // Favourites and panel selection never reach DoAction. SelectActionPad looks up a pad
            // child named ReferenceIds[0] and keeps the current panel when no child has that name.
            if (actionInfo.Action == ActionPadActionEnum.LoadFavorites)
                actionPad.CurrentPanel = (Control)Call(manager, "GetActionPadFavoriteCustomPanel");
            else if (actionInfo.Action == ActionPadActionEnum.SelectActionPad)
                actionPad.CurrentPanel = actionPad.Controls[actionInfo.ReferenceIds[0]] ?? actionPad.CurrentPanel;
            else if (!IsReturn(actionInfo.Action) && !(bool)Call(manager, "DoAction", actionInfo, actionInfo.UsesBlocked))
            {
                if (actionInfo.Action == ActionPadActionEnum.ChangeWithQuantity && actionInfo.ReferenceIds != null && actionInfo.ReferenceIds.Length > 0)
                    manager.ProcessKeyPress(new KeyPressEventArgs(GetCharFromReferenceId(actionInfo.ReferenceIds[0])));
                return false;
            }
            // After a handled action, a return goes back to the start panel. So does any button on
            // a panel tagged with an action, and that tagged panel is disposed. A return pressed
            // on an untagged panel switches panels without disposing anything.
            if (IsReturn(actionInfo.Action) || (panel != null && panel.Tag is ActionPadActionEnum && !panel.IsDisposed))
            {
                actionPad.CurrentPanel = (Control)Call(manager, "GetActionPadStartPanel");
                if (panel != null && panel.Tag is ActionPadActionEnum)
                    panel.Dispose();
            }
            return true;
        }

        internal static void UpdateActionPadButtonsGeneric(LoginView login, CashDeskWindowManager manager, ActionPad actionPad)
        {
            UpdateActionPadButtonsGeneric(login, manager, actionPad, UpdateActionPadButtonsEnum.All);
        }

        /// <summary>Gives each button of the pad the caption, font, pressed, blocked and enabled state the manager computes.</summary>
        internal static void UpdateActionPadButtonsGeneric(LoginView login, CashDeskWindowManager manager, ActionPad actionPad, UpdateActionPadButtonsEnum aspects)
        {
            // The buttons are collected into a list first, so the walk over the controls ends
            // before any manager method runs.
            foreach (ActionButton button in Buttons(actionPad).ToList())
            {
                ActionInfoView actionInfo = button.ActionInfo as ActionInfoView;
                if (actionInfo == null)
                    continue;
                if ((aspects & UpdateActionPadButtonsEnum.Text) != 0)
                {
                    string value = (string)Call(manager, "GetActionInfoTextValue", actionInfo);
                    // The caption is rebuilt from actionInfo.Text on each call, so values do not
                    // pile up. For example, "Discount" with a value of "10%" becomes "Discount", a
                    // new line, then "10%".
                    button.Text = string.IsNullOrEmpty(value) ? actionInfo.Text : actionInfo.Text + Environment.NewLine + value;
                }
                if ((aspects & UpdateActionPadButtonsEnum.Font) != 0)
                    button.Font = (Font)Call(manager, "GetActionInfoFontValue", actionInfo) ?? actionPad.Font;
                if ((aspects & UpdateActionPadButtonsEnum.Pressed) != 0)
                    button.Pressed = (bool)Call(manager, "GetActionInfoPressedValue", actionInfo);
                if ((aspects & UpdateActionPadButtonsEnum.Blocked) != 0)
                    button.Blocked = (bool)Call(manager, "GetActionInfoBlockedValue", actionInfo);
                // The conditional binds after ||, so return and close buttons simply follow the
                // pad's Enabled state, and every other button asks the manager.
                if ((aspects & UpdateActionPadButtonsEnum.Enabled) != 0)
                    button.Enabled = IsReturn(actionInfo.Action) || actionInfo.Action == ActionPadActionEnum.CloseApplication ? actionPad.Enabled : (bool)Call(manager, "GetActionInfoEnabledValue", actionInfo);
            }
        }

        internal static void ClearActionPad(ActionPad actionPad)
        {
            actionPad.ClearPanels();
        }

        private static Control Panel(IEnumerable<ActionInfoView> actions)
        {
            // The panel is neither named nor added to the pad here; callers do both.
            FlowLayoutPanel panel = new FlowLayoutPanel { AutoScroll = true };
            foreach (ActionInfoView actionInfo in actions)
                panel.Controls.Add(new ActionButton(actionInfo) { Text = actionInfo.Text });
            return panel;
        }

        /// <summary>Adds the panels of a server pad to the pad; the first returned is its start panel.</summary>
        internal static List<Control> LoadActionPadView(ActionPadView actionPadView, ActionPad actionPad)
        {
            List<Control> panels = new List<Control>();
            // A null view or a null panel list adds nothing and returns an empty list.
            if (actionPadView == null || actionPadView.Panels == null)
                return panels;
            foreach (ActionPadPanelView panelView in actionPadView.Panels)
            {
                // A panel with no buttons becomes an empty panel. Its name is the id that
                // SelectActionPad looks up.
                Control panel = Panel(panelView.Buttons ?? new ActionInfoView[0]);
                panel.Name = panelView.Id;
                actionPad.AddPanel(panel);
                panels.Add(panel);
            }
            return panels;
        }

        /// <summary>
        /// A panel of one button per object (its id the button's reference) for the action, and a
        /// button back; it replaces the panel of objects shown before, and is shown when asked.
        /// </summary>
        internal static void ComputesActionPad(Torvozo.Services.LoginView login, ActionPadTypeToComputeEnum actionPadType, BaseView[] views, ActionPadActionEnum action, ActionPad actionPad, bool show)
        {
            // Panels tagged by an earlier call are disposed before the new one is added.
            foreach (Control computed in actionPad.Controls.Cast<Control>().Where(c => c.Tag is ActionPadActionEnum).ToList())
                computed.Dispose();
            // Each view gives a button whose reference is the view's id, and a Back button with
            // ReturnActionPad comes last. Three views make four buttons, and null views make only
            // Back.
            Control panel = Panel((views ?? new BaseView[0]).Select(v => new ActionInfoView(v.Id, v.StringRepresentation, action) { ReferenceIds = new[] { v.Id } })
                .Concat(new[] { new ActionInfoView(string.Empty, FindMessage(LocalizationEnum.Back), ActionPadActionEnum.ReturnActionPad) }));
            // The tag marks the panel as computed, which lets DoActionGeneric and the next call
            // here find it and dispose it.
            panel.Tag = action;
            actionPad.AddPanel(panel);
            if (show)
                actionPad.CurrentPanel = panel;
        }

        #endregion

        #region Numbers

        internal static char CharDecimal
        {
            // The separator is read on every access, so it follows changes to the current culture.
            // Only its first character is used.
            get { return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator[0]; }
        }

        /// <summary>The key of a keypad button: the first character of its reference id.</summary>
        internal static char GetCharFromReferenceId(string referenceId)
        {
            // For example, "12" gives '1'. A null or empty id gives '\0'.
            return string.IsNullOrEmpty(referenceId) ? '\0' : referenceId[0];
        }

        internal static bool IsOKForNumbers(char key)
        {
            // This checks only which characters are allowed; their position and count are enforced
            // by HandleCharForNumbers.
            return char.IsDigit(key) || key == '-' || key == CharDecimal;
        }

        /// <summary>
        /// The number typed so far with the key: added to it (concatenate) or starting a new one.
        /// An integer takes digits only; another number also a leading sign and one decimal separator.
        /// </summary>
        internal static string HandleCharForNumbers(char key, string number, bool integerOnly, bool concatenate)
        {
            // Without concatenate, every key starts a new number, and a null number counts as
            // empty. A key that is not accepted then yields "".
            number = concatenate ? number ?? string.Empty : string.Empty;
            if (char.IsDigit(key))
                number = (number == "0" ? string.Empty : number) + key;
            else if (!integerOnly && key == '-' && number.Length == 0)
                number = "-";
            else if (!integerOnly && key == CharDecimal && number.IndexOf(CharDecimal) < 0)
                number += key;
            return number;
        }

        #endregion

        #region Transaction rows

        internal static Operation ProductOperationViewToOperation(Context context, ProductOperationView productOperation)
        {
            bool refund = productOperation.Type == ProductOperationTypeEnum.Refund;
            // An unknown currency id falls back to the main currency.
            CurrencyView currency = CurrencyServiceManager.MyInstance.GetCurrency(context.Login, productOperation.CurrencyId) ?? CurrencyServiceManager.MyInstance.GetMainCurrency(context.Login);
            // The short name is used when it is present, giving for example "2 x Coffee".
            string text = productOperation.Quantity + " x " + (productOperation.PrimaryShortStringRepresentation ?? productOperation.StringRepresentation);
            // A refund is shown with its amount negated, so an amount of 5 reads as -5. With no
            // current transaction, the row's transaction id is null.
            return new Operation(productOperation.Id, context.Transaction == null ? null : context.Transaction.Id, refund ? OperationTypeEnum.ProductReturning : OperationTypeEnum.ProductSelling,
                text, CurrencyServiceManager.MyInstance.Format(refund ? -productOperation.Amount : productOperation.Amount, currency), productOperation);
        }

        internal static Operation PaymentOperationViewToOperation(LoginView login, TransactionView transaction, PaymentOperationView paymentOperation)
        {
            // Payments are shown negated in the main currency, so a payment of 20 reads as -20.
            // The transaction must be non-null here.
            return new Operation(paymentOperation.Id, transaction.Id, OperationTypeEnum.CashCurrency, paymentOperation.StringRepresentation,
                CurrencyServiceManager.MyInstance.Format(-paymentOperation.AmountInMainCurrency, CurrencyServiceManager.MyInstance.GetMainCurrency(login)), paymentOperation);
        }

        /// <summary>An operation can be priced and added once it has a product and a quantity.</summary>
        internal static bool ProductOperationIsValid(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            // This returns false for a null operation, an empty product id, or a quantity of 0 or
            // less.
            return productOperation != null && !string.IsNullOrEmpty(productOperation.ProductId) && productOperation.Quantity > 0;
        }

        #endregion

        #region Configuration dialogs

        internal static string FormatLocalConfigurationHeader()
        {
            ShortView cashDesk = LoginServiceManager.MyInstance.GetCashDesk(null);
            // When there is no cash desk, the header is formatted with an empty string.
            return string.Format(FindMessage(LocalizationEnum.LocalConfigurationHeader), cashDesk == null ? string.Empty : cashDesk.StringRepresentation);
        }

        internal static string FormatRemoteConfigurationHeader(ConfigurationView configuration, string deviceId)
        {
            // Only the General level uses the general header; a null configuration or any other
            // level gets the cash desk header.
            if (configuration != null && configuration.Level == SettingsLevelEnum.General)
                return string.Format(FindMessage(LocalizationEnum.GeneralConfigurationHeader), deviceId);
            return string.Format(FindMessage(LocalizationEnum.CashDeskConfigurationHeader), deviceId);
        }

        /// <summary>The choice of a list attribute: its items; the default value chosen first.</summary>
        internal static IListDataControlManager GetListAttributeTypeViewControlManager(ListAttributeTypeView listAttributeTypeView)
        {
            // A null list gives no items.
            ListItem[] items = (listAttributeTypeView.List ?? new ListItemView[0]).Select(i => new ListItem(i.Id, i.StringRepresentation)).ToArray();
            ListItemView defaultValue = listAttributeTypeView.DefaultValue as ListItemView;
            // Value is the first item whose id matches the default. It is null when the default is
            // not a ListItemView or when no item matches.
            return new ListDataControlManager { Items = items, Value = items.FirstOrDefault(i => defaultValue != null && i.Id == defaultValue.Id) };
        }

        /// <summary>
        /// This manager only holds the items and the chosen value, so Dispose has nothing to
        /// release.
        /// </summary>
        private class ListDataControlManager : IListDataControlManager
        {
            public ListItem[] Items { get; set; }
            public object Value { get; set; }

            public void Dispose()
            {
            }
        }

        #endregion

        #region Messages and windows

        internal static void ShowValidationViewMessage(WindowManager owner, ValidationView validationView)
        {
            Torvozo.Application.HelperClass.ShowValidationViewMessage(owner, validationView);
        }

        internal static void ShowValidationViewMessage(WindowManager owner, ValidationView validationView, string legend)
        {
            Torvozo.Application.HelperClass.ShowValidationViewMessage(owner, validationView, legend);
        }

        /// <summary>A question answered Yes or Cancel.</summary>
        internal static StandardMessageBoxButtons ShowQuestionMessageBox(WindowManager owner, string text)
        {
            // The method returns whatever e.Result holds once OnStandardMessageBoxRequired
            // returns.
            StandardMessageBoxEventArgs e = new StandardMessageBoxEventArgs(text, owner.TitleText, StandardMessageBoxButtons.Yes | StandardMessageBoxButtons.Cancel, StandardMessageBoxIcon.Question);
            owner.OnStandardMessageBoxRequired(e);
            return e.Result;
        }

        internal static void ShowWarningMessageBox(WindowManager owner, string text)
        {
            // This shows the warning with an empty detail text.
            ShowWarningMessageBox(owner, text, string.Empty);
        }

        internal static void ShowWarningMessageBox(WindowManager owner, string text, string detailText)
        {
            Torvozo.Application.HelperClass.ShowWarningMessageBox(owner, text, detailText);
        }

        internal static void ShowInformationMessageBox(WindowManager owner, string text)
        {
            // This shows the information with an empty detail text.
            ShowInformationMessageBox(owner, text, string.Empty);
        }

        internal static void ShowInformationMessageBox(WindowManager owner, string text, string detailText)
        {
            Torvozo.Application.HelperClass.ShowInformationMessageBox(owner, text, detailText);
        }

        /// <summary>An information answered by buttons of its own; returns the one chosen.</summary>
        internal static OneToOneRelationStruct ShowInformationMessageBox(WindowManager owner, string text, string detailText, List<OneToOneRelationStruct> buttons, OneToOneRelationStruct defaultButton)
        {
            StandardMessageBoxParameter parameters = new StandardMessageBoxParameter { Text = text, DetailText = detailText, Caption = owner.TitleText, StandardMessageBoxIcon = StandardMessageBoxIcon.Information, CustomButtons = buttons, DefaultCustomButton = defaultButton };
            owner.OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(parameters));
            // The chosen button is read from the same parameters object after the event is raised.
            return parameters.CustomResult;
        }

        internal static void ShowReportWindow(Context context, WindowManager owner, ReportTypeEnum reportType, ReportDocument report)
        {
            // The reports manager is disposed when OnSecondaryWindowRequired returns.
            using (ReportsWindowManager reports = new ReportsWindowManager(context, reportType))
            {
                reports.Report = report;
                owner.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(reports, null));
            }
        }

        internal static void ShowInvoiceWindow(WindowManager owner, ReportDocument invoice, int copiesQuantity)
        {
            using (CashDeskPresentationLayer.ReportsWindowManager reports = new CashDeskPresentationLayer.ReportsWindowManager())
            {
                reports.TitleText = owner.TitleText;
                // The number of copies fills the localized invoice text's first placeholder.
                reports.ControlHeader = string.Format(FindMessage(LocalizationEnum.Invoice), copiesQuantity);
                reports.Report = invoice;
                owner.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(reports, null));
            }
        }

        #endregion
    }
}
