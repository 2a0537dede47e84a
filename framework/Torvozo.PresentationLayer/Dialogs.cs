/*
 * Builds the WinForms dialogs over the managers. Each constructor sizes the form, adds labelled
 * fields through the WindowManagerForm helpers, and ties them to the manager by property name,
 * through Bind helpers or OnRefresh callbacks. It then adds buttons that end the dialog with
 * CloseWith. The login, additional data, date and payment dialogs check input or ask the manager
 * on OK and stay open on a refusal. The issuing, shift and report dialogs close at once, leaving
 * the values in their manager. Warnings go through WindowManager.OnStandardMessageBoxRequired.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CrystalDecisions.Windows.Forms;
using Torvozo.PresentationLayer;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskPresentationLayer
{
    /// <summary>The login: user and password; OK asks the manager to confirm them and stays open when it refuses.</summary>
    public class FormLogin : WindowManagerForm
    {
        public FormLogin(LoginWindowManager manager) : base(manager)
        {
            ClientSize = new Size(460, 260);
            TableLayoutPanel fields = AddFields();
            // Password fields in this file pass true as BindText's second argument; plain fields
            // pass false.
            TextBox key = (TextBox)AddField(fields, "User", BindText("Key", false));
            TextBox password = (TextBox)AddField(fields, "Password", BindText("Password", true));
            // Re-reads KeyEnabled whenever that property is refreshed, so unlocking can lock the
            // user box while the dialog is open.
            OnRefresh("KeyEnabled", delegate { key.Enabled = manager.KeyEnabled; });
            Action focus = delegate
            {
                // Uses FocusedControl when it is set; otherwise Key when KeyEnabled is true, else
                // Pswd. Example: unlocking with KeyEnabled false and no FocusedControl focuses the
                // password box. Badge and Barcode fall to the key box.
                Controls4LoginWindowEnum field = manager.FocusedControl ?? (manager.KeyEnabled ? Controls4LoginWindowEnum.Key : Controls4LoginWindowEnum.Pswd);
                TextBox box = field == Controls4LoginWindowEnum.Pswd || field == Controls4LoginWindowEnum.KeyConf ? password : key;
                box.Focus();
                // Selects the existing text so the user can retype over it.
                box.SelectAll();
            };
            AcceptButton = AddButton("OK", delegate
            {
                // On refusal the dialog stays open and focus returns to the field for another try.
                if (manager.ConfirmLogin())
                    CloseWith(DialogResult.OK);
                else
                    focus();
            });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            // Focus is set on Shown, because a control on a form that is not yet visible cannot
            // take focus.
            Shown += delegate { focus(); };
        }
    }

    /// <summary>The coder configuration: protocol, region and reader with their passwords.</summary>
    public class FormIssuingConfiguration : WindowManagerForm
    {
        public FormIssuingConfiguration(IssuingConfigurationWindowManager manager) : base(manager)
        {
            ClientSize = new Size(480, 340);
            TableLayoutPanel fields = AddFields();
            // Every member of the enum has an entry, so the lookup in Shown always finds a
            // control.
            Dictionary<Controls4IssuingConfigurationWindowEnum, Control> controls = new Dictionary<Controls4IssuingConfigurationWindowEnum, Control>
            {
                { Controls4IssuingConfigurationWindowEnum.ConnectionProtocol, AddField(fields, "Connection protocol", BindChoice("AvailableConnectionProtocols", "ConnectionProtocol")) },
                { Controls4IssuingConfigurationWindowEnum.RegionId, AddField(fields, "Region", BindText("RegionId", false)) },
                { Controls4IssuingConfigurationWindowEnum.RegionPassword, AddField(fields, "Region password", BindText("RegionPassword", true)) },
                { Controls4IssuingConfigurationWindowEnum.ReaderId, AddField(fields, "Reader", BindText("ReaderId", false)) },
                { Controls4IssuingConfigurationWindowEnum.ReaderPassword, AddField(fields, "Reader password", BindText("ReaderPassword", true)) },
            };
            // OK closes with no check; the values are already in the manager through the bindings.
            AcceptButton = AddButton("OK", delegate { CloseWith(DialogResult.OK); });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            Shown += delegate { controls[manager.FocusedControl ?? Controls4IssuingConfigurationWindowEnum.ConnectionProtocol].Focus(); };
        }
    }

    /// <summary>The choice of a shift: its accounting date, then the shift.</summary>
    public class FormSelectShift : WindowManagerForm
    {
        public FormSelectShift(SelectShiftWindowManager manager) : base(manager)
        {
            ClientSize = new Size(520, 400);
            // FormatString "d" shows each date in the culture's short date pattern.
            ListBox dates = new ListBox { Dock = DockStyle.Left, Width = 160, IntegralHeight = false, FormatString = "d", FormattingEnabled = true };
            ListBox shifts = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };
            // Dates are loaded once. A null array gives an empty list, and later changes to
            // AccountingDates are not shown.
            dates.Items.AddRange((manager.AccountingDates ?? new DateTime[0]).Cast<object>().ToArray());
            // The null guard skips a cleared selection. Setting the date makes the manager rebuild
            // Shifts.
            dates.SelectedIndexChanged += delegate { if (dates.SelectedItem != null) manager.SelectedAccountingDate = (DateTime)dates.SelectedItem; };
            OnRefresh("Shifts", delegate
            {
                // The shift list is cleared and refilled on each "Shifts" refresh; the shift
                // selection is not kept.
                shifts.Items.Clear();
                shifts.Items.AddRange(manager.Shifts ?? new ShiftItem[0]);
            });
            // Clearing the list can pass a null SelectedItem, so SelectedShift can become null.
            shifts.SelectedIndexChanged += delegate { manager.SelectedShift = (ShiftItem)shifts.SelectedItem; };
            Controls.Add(shifts);
            Controls.Add(dates);
            // Bringing the Fill list to the top of the z-order makes WinForms dock the left date
            // list first; the shifts take the remaining space.
            shifts.BringToFront();
            Buttons.Controls.Add(BindCheck("GoBackAfterAction", "Back to this choice afterwards"));
            AcceptButton = AddButton("OK", delegate { CloseWith(DialogResult.OK); });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            // Moves the first child of Buttons to the last index, after the two buttons added
            // above.
            Buttons.Controls.SetChildIndex(Buttons.Controls[0], Buttons.Controls.Count - 1);
            // A non-empty list starts on its first date; with no dates, nothing is selected.
            if (dates.Items.Count > 0)
                dates.SelectedIndex = 0;
        }
    }

    /// <summary>The report window: the report in the viewer.</summary>
    public class FormReports : WindowManagerForm
    {
        public FormReports(ReportsWindowManager manager) : base(manager)
        {
            // Kept as the typed ReportsWindowManager for callers of the form.
            Manager = manager;
            ClientSize = new Size(760, 560);
            CrystalReportViewer viewer = new CrystalReportViewer { Dock = DockStyle.Fill };
            Controls.Add(viewer);
            viewer.BringToFront();
            OnRefresh("Report", delegate { viewer.ReportSource = manager.Report; });
            // The form's window state follows the manager's WindowState whenever that name is
            // refreshed.
            OnRefresh("WindowState", delegate { WindowState = manager.WindowState; });
            // Set as CancelButton so Escape also closes; the dialog result is still OK.
            CancelButton = AddButton("Close", delegate { CloseWith(DialogResult.OK); });
        }

        public ReportsWindowManager Manager { get; private set; }
    }

    /// <summary>Values to enter, a field a prompt; OK hands them to the manager, which may keep the window open.</summary>
    public class FormAdditionalData : WindowManagerForm
    {
        public FormAdditionalData(IAdditionalDataWindowManager manager) : base((WindowManager)manager)
        {
            TableLayoutPanel fields = AddFields();
            // Null prompts or values are treated as empty arrays.
            string[] prompts = manager.Prompts ?? new string[0];
            string[] values = manager.Values ?? new string[0];
            // One box per prompt, filled from the value at the same index. Example: three prompts
            // and two values leave the third box empty; values beyond the prompt count are
            // dropped.
            TextBox[] boxes = prompts.Select((prompt, i) => (TextBox)AddField(fields, prompt, new TextBox { Width = 300, Text = i < values.Length ? values[i] : string.Empty })).ToArray();
            AcceptButton = AddButton("OK", delegate
            {
                // The whole array is replaced, one entry per box, before FinishProcess checks it.
                manager.Values = boxes.Select(b => b.Text).ToArray();
                // If FinishProcess returns false, the dialog stays open with its text intact.
                if (manager.FinishProcess(true))
                    CloseWith(DialogResult.OK);
            });
            Button cancel = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            // When CancelEnabled is false, the button is disabled but is still assigned as the
            // form's CancelButton.
            cancel.Enabled = manager.CancelEnabled;
            CancelButton = cancel;
        }
    }

    /// <summary>The choice of a date, or of a time of day, within the manager's limits.</summary>
    public class FormDateTime : WindowManagerForm
    {
        public FormDateTime(IDateTimeWindowManager manager) : base((WindowManager)manager)
        {
            ClientSize = new Size(420, 220);
            // In TimeOnly mode the picker shows a time with an up-down spinner instead of a
            // calendar drop-down.
            DateTimePicker picker = new DateTimePicker { Width = 260, Format = manager.TimeOnly ? DateTimePickerFormat.Time : DateTimePickerFormat.Long, ShowUpDown = manager.TimeOnly };
            // Clamps the start value into the manager's limits. Example: a SelectedDateTime before
            // MinValue opens on MinValue.
            picker.Value = manager.SelectedDateTime < manager.MinValue ? manager.MinValue : manager.SelectedDateTime > manager.MaxValue ? manager.MaxValue : manager.SelectedDateTime;
            AddField(AddFields(), manager.TimeOnly ? "Time" : "Date", picker);
            AcceptButton = AddButton("OK", delegate
            {
                // The picker itself has no limits, so the range is checked again on OK. An
                // out-of-range value warns and leaves the dialog open.
                if (picker.Value < manager.MinValue || picker.Value > manager.MaxValue)
                {
                    WindowManager.OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs("Choose a date from " + manager.MinValue.ToShortDateString() + " to " + manager.MaxValue.ToShortDateString() + ".", WindowManager.TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));
                    return;
                }
                // Stored only after the range check passes.
                manager.SelectedDateTime = picker.Value;
                CloseWith(DialogResult.OK);
            });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
        }
    }

    /// <summary>The payment of a transaction: the amount due, the payments made, a payment type and an amount; closes once paid.</summary>
    public class FormPayments : WindowManagerForm
    {
        public FormPayments(IPaymentsWindowManager manager) : base((WindowManager)manager)
        {
            ClientSize = new Size(520, 420);
            TableLayoutPanel fields = AddFields();
            // Larger bold label; its text is set on each "AmountDue" refresh.
            Label due = (Label)AddField(fields, "Amount due", new Label { AutoSize = true, Font = new Font(Font.FontFamily, 14, FontStyle.Bold) });
            OnRefresh("AmountDue", delegate { due.Text = manager.AmountDue; });
            AddField(fields, "Payment type", BindChoice("PaymentTypes", "PaymentType"));
            TextBox amount = (TextBox)AddField(fields, "Amount", new TextBox { Width = 140 });
            // Shown with two decimals, e.g. 12.5 becomes "12.50", using the current culture's
            // separator.
            OnRefresh("Amount", delegate { amount.Text = manager.Amount.ToString("0.00"); });
            ListBox payments = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };
            OnRefresh("Payments", delegate
            {
                payments.Items.Clear();
                // Refilled on each "Payments" refresh. A null array gives an empty list.
                payments.Items.AddRange(manager.Payments ?? new string[0]);
            });
            Controls.Add(payments);
            // Brings the Fill list to the top of the z-order so the docked field panel keeps its
            // own space.
            payments.BringToFront();
            AcceptButton = AddButton("Pay", delegate
            {
                decimal value;
                // Parses with the current culture. Text that does not parse warns and keeps the
                // dialog open without calling the manager.
                if (!decimal.TryParse(amount.Text, out value))
                {
                    WindowManager.OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs("Enter the amount as a number.", WindowManager.TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));
                    return;
                }
                // The amount is stored before AddPayment runs, since AddPayment pays with the
                // manager's Amount.
                SetProperty("Amount", value);
                // The dialog stays open after a partial payment and closes only once AddPayment
                // reports the transaction paid.
                if (manager.AddPayment())
                    CloseWith(DialogResult.OK);
            });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
        }
    }
}
