/*
 * Builds the cash desk screen in code and keeps it in step with a CashDeskWindowManager. Each
 * label, list and button registers a delegate through OnRefresh under a manager property name, and
 * that delegate reads the property back into the control. User input goes the other way, as calls
 * on the manager: selection, edit, delete, validate, the sale/refund toggle and key presses. Once
 * the form is shown, one timer polls the server status and another checks each minute for the day
 * change. Closing first needs the manager's FinishProcess to agree, and afterwards the timers stop
 * and the manager event is detached.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Torvozo.PresentationLayer;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskPresentationLayer
{
    /// <summary>
    /// The cash desk window: the header (logo, connection lines, shift turnover, server status),
    /// the operation being built (its lines, quantity, prices, in the colour of the lights mode),
    /// the transaction's rows and amount, the information areas, the action pad and the buttons
    /// (validate, delete, sale/refund, close). It forwards keys, clicks and its timers (day change,
    /// server status) to the manager and shows the card windows it asks for.
    /// </summary>
    public class FormCashDesk : WindowManagerForm
    {
        /// <summary>
        /// The LightsMode refresh indexes this map directly, so every mode the manager can report
        /// needs an entry here, or that refresh throws KeyNotFoundException.
        /// </summary>
        private static readonly Dictionary<LightsModeEnum, Color> _lights = new Dictionary<LightsModeEnum, Color>
        {
            { LightsModeEnum.Sale, Color.Honeydew },
            { LightsModeEnum.OrderVoucher, Color.LightYellow },
            { LightsModeEnum.OrderCustomization, Color.Bisque },
        };

        private readonly CashDeskWindowManager _manager;
        /// <summary>
        /// Holds the server status images; ShowStatus empties and refills it on each update.
        /// </summary>
        private readonly FlowLayoutPanel _status = new FlowLayoutPanel { Dock = DockStyle.Right, AutoSize = true, WrapContents = false };
        /// <summary>
        /// Its interval is set in Shown from ChannelPadRefreshingIntervalInSeconds, and it is
        /// started only when that value is positive.
        /// </summary>
        private readonly Timer _statusTimer = new Timer();
        /// <summary>
        /// Ticks once a minute, so a day change runs at most about 60 seconds after its scheduled
        /// time.
        /// </summary>
        private readonly Timer _dayTimer = new Timer { Interval = 60000 };
        /// <summary>
        /// The next moment at which DoDayChange is due. Shown sets it, and each day change moves it
        /// forward by exactly one day.
        /// </summary>
        private DateTime _nextDayChange;

        public FormCashDesk(CashDeskWindowManager manager) : base(manager)
        {
            _manager = manager;
            ClientSize = new Size(1024, 740);
            // With KeyPreview on, keys typed while a child control such as the operations list has
            // focus still reach OnKeyPress and so the manager.
            KeyPreview = true;
            // The base header is hidden because the top panel built below takes its place.
            Header.Visible = false;

            Panel top = new Panel { Dock = DockStyle.Top, Height = 64, Padding = new Padding(4) };
            PictureBox logo = new PictureBox { Dock = DockStyle.Left, Width = 64, SizeMode = PictureBoxSizeMode.Zoom, Image = manager.ApplicationLogo };
            Label line1 = Line("Connection1stLine", DockStyle.Top);
            Label line2 = Line("Connection2ndLine", DockStyle.Top);
            Label turnover = Clickable(Info("InformationDataTopRight", DockStyle.Right), manager.ShowWholeInformationDataTopRight);
            turnover.Width = 260;
            // Windows Forms docks the last control in the collection first. So the logo takes the
            // left edge, _status the far right, turnover sits just left of it, and line1 lands
            // above line2 in the space between. Reordering this array moves them.
            top.Controls.AddRange(new Control[] { line2, line1, turnover, _status, logo });
            // The manager's ServersStatus property is pushed here on refresh, while _statusTimer
            // separately polls GetServersStatus.
            OnRefresh("ServersStatus", delegate { ShowStatus(manager.ServersStatus); });

            Panel current = new Panel { Dock = DockStyle.Top, Height = 150, Padding = new Padding(6) };
            Label quantity = Line("CurrentOperationQuantity", DockStyle.Right);
            quantity.Width = 120;
            Panel prices = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            Label unitPrice = Line("CurrentOperationUnitPrice", DockStyle.Left);
            unitPrice.Width = 220;
            prices.Controls.AddRange(new Control[] { Line("CurrentOperationPrice", DockStyle.Fill), unitPrice });
            // Prices dock to the bottom first, quantity to the right above them, then the four
            // lines stack with the 1st line on top. After 6 px padding top and bottom, the 150 px
            // panel leaves 138 px, and 4 × 26 + 30 = 134 px fits.
            current.Controls.AddRange(new Control[] { Line("CurrentOperationData4thLine", DockStyle.Top), Line("CurrentOperationData3rdLine", DockStyle.Top), Line("CurrentOperationData2ndLine", DockStyle.Top), Line("CurrentOperationData1stLine", DockStyle.Top), quantity, prices });
            OnRefresh("LightsMode", delegate { current.BackColor = _lights[manager.LightsMode]; });

            Panel information = new Panel { Dock = DockStyle.Top, Height = 40 };
            Label middleLeft = Clickable(Info("InformationDataMiddleLeft", DockStyle.Left), manager.ShowWholeInformationDataMiddleLeft);
            middleLeft.Width = 240;
            information.Controls.AddRange(new Control[] { Clickable(Info("InformationDataMiddleRight", DockStyle.Fill), manager.ShowWholeInformationDataMiddleRight), middleLeft });

            // IntegralHeight is off so the list fills its docked area exactly instead of snapping
            // to a whole number of rows.
            ListBox operations = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false, Font = new Font(Font.FontFamily, 11) };
            // The whole list is rebound on each Operations refresh, which resets the selection;
            // the SelectedIndexChanged handler below passes the new selection to the manager.
            OnRefresh("Operations", delegate { operations.DataSource = manager.Operations; });
            // The as cast yields null when no row is selected, which is why every handler that
            // uses SelectedOperation checks it for null first.
            operations.SelectedIndexChanged += delegate { manager.SelectedOperation = operations.SelectedItem as Operation; };
            operations.DoubleClick += delegate { if (manager.SelectedOperation != null) manager.EditOperation(manager.SelectedOperation.Identifier); };
            // A right click selects the row under the pointer before the context menu opens, so
            // the menu acts on that row. Over empty space IndexFromPoint returns -1, which clears
            // the selection and makes the menu items do nothing.
            operations.MouseDown += delegate(object sender, MouseEventArgs e) { if (e.Button == MouseButtons.Right) operations.SelectedIndex = operations.IndexFromPoint(e.Location); };
            operations.ContextMenu = new ContextMenu(new[]
            {
                new MenuItem("Edit", delegate { if (manager.SelectedOperation != null) manager.EditOperation(manager.SelectedOperation.Identifier); }),
                new MenuItem("Delete", delegate { if (manager.SelectedOperation != null) manager.DeleteOperation(manager.SelectedOperation.Identifier); }),
                new MenuItem("Details", delegate { if (manager.SelectedOperation != null) manager.ShowOperationDetails(manager.SelectedOperation.Identifier); }),
                new MenuItem("Transaction details", delegate { if (manager.SelectedOperation != null) manager.ShowTransactionDetails(manager.SelectedOperation.TransactionIdentifier); }),
            });

            Panel totals = new Panel { Dock = DockStyle.Bottom, Height = 90 };
            PictureBox transactionImage = new PictureBox { Dock = DockStyle.Right, Width = 90, SizeMode = PictureBoxSizeMode.Zoom };
            OnRefresh("TransactionImage", delegate { transactionImage.Image = manager.TransactionImage; });
            Label end = Line("EndTransactionLabel", DockStyle.Top);
            // The image docks right first, then the end label and the business-customer line stack
            // at the top, and the amount fills the rest.
            totals.Controls.AddRange(new Control[] { Line("TransactionAmountValue", DockStyle.Fill), Line("B2BCustomerInfo", DockStyle.Top), end, transactionImage });
            // The end label's visibility depends on several manager values, so the same delegate
            // is registered under each of these names and recomputes whenever any of them changes.
            foreach (string change in new[] { "Operations", "TransactionAmountValue", "B2BCustomerInfo" })
                OnRefresh(change, delegate { end.Visible = manager.ShowTransactionEnd; ShowLine(end, manager.EndTransactionLabel); });

            Panel sale = new Panel { Dock = DockStyle.Fill };
            // Reverse dock order: current takes the top, information goes below it, totals take
            // the bottom, and operations fill what is left.
            sale.Controls.AddRange(new Control[] { operations, totals, information, current });
            // When the manager supplies no pad, an empty ActionPad keeps the 520 px column so the
            // layout does not shift.
            ActionPad pad = manager.CashDeskPad ?? new ActionPad();
            pad.Dock = DockStyle.Right;
            pad.Width = 520;
            Label bottom = Clickable(Info("InformationDataBottom", DockStyle.Bottom), manager.ShowWholeInformationDataBottom);
            Label locked = new Label { Dock = DockStyle.Fill, Text = "Locked", TextAlign = ContentAlignment.MiddleCenter, Font = new Font(Font.FontFamily, 24, FontStyle.Bold), Visible = false };
            Controls.AddRange(new Control[] { locked, sale, pad, bottom, top });
            // Locked and sale both fill the same area; the one in front is drawn, and locked
            // starts hidden.
            sale.BringToFront();
            OnRefresh("IsLocked", delegate
            {
                locked.Visible = manager.IsLocked;
                // While locked, both the sale area and the pad are hidden; the header and bottom
                // information stay visible.
                sale.Visible = pad.Visible = !manager.IsLocked;
                locked.BringToFront();
            });

            Button validate = AddButton("Validate", delegate { manager.AddCurrentOperation(); });
            Button delete = AddButton("Delete", delegate { if (manager.SelectedOperation != null) manager.DeleteOperation(manager.SelectedOperation.Identifier); });
            // The button text starts empty and is set to Sale or Refund by the
            // CurrentOperationTypeIsSale refresh below; a click flips that flag on the manager.
            Button switchType = AddButton(string.Empty, delegate { manager.CurrentOperationTypeIsSale = !manager.CurrentOperationTypeIsSale; });
            // Closing goes through OnFormClosing, where the manager can still refuse.
            Button close = AddButton("Close", delegate { Close(); });
            OnRefresh("CurrentOperationTypeIsSale", delegate { switchType.Text = manager.CurrentOperationTypeIsSale ? "Sale" : "Refund"; });
            // EnabledActions is a set of flags, and each button is enabled only when its bit is
            // set. For example, flags holding only Validate and Close leave Delete and the
            // sale/refund switch disabled.
            OnRefresh("EnabledActions", delegate
            {
                validate.Enabled = (manager.EnabledActions & EnabledActions4CashDeskWindowEnum.EnableButtonValidate) != 0;
                delete.Enabled = (manager.EnabledActions & EnabledActions4CashDeskWindowEnum.EnableButtonDelete) != 0;
                switchType.Enabled = (manager.EnabledActions & EnabledActions4CashDeskWindowEnum.EnableButtonSwitchOperationType) != 0;
                close.Enabled = (manager.EnabledActions & EnabledActions4CashDeskWindowEnum.EnableButtonClose) != 0;
            });

            // Detached again in OnFormClosed.
            manager.DataCarrierViewWindowRequired += Manager_DataCarrierViewWindowRequired;
            _statusTimer.Tick += delegate { ShowStatus(manager.GetServersStatus()); };
            _dayTimer.Tick += delegate
            {
                // Until the scheduled time is reached, a tick does nothing.
                if (DateTime.Now < _nextDayChange)
                    return;
                // The time moves forward before DoDayChange runs, so a tick that arrives while
                // that call is still busy finds nothing due. After a gap of several days, one day
                // is caught up per tick.
                _nextDayChange = _nextDayChange.AddDays(1);
                manager.DoDayChange();
            };
            Shown += delegate
            {
                // Shows the status at once instead of waiting a whole timer interval.
                ShowStatus(manager.GetServersStatus());
                int seconds = manager.ChannelPadRefreshingIntervalInSeconds;
                if (seconds > 0)
                {
                    // Seconds become milliseconds, so 30 gives 30000 ms.
                    _statusTimer.Interval = seconds * 1000;
                    _statusTimer.Start();
                }
                // Worked case: with a 04:00 day-change span and the form shown at 10:00, today's
                // 04:00 has passed, so the first change is set for tomorrow at 04:00. Shown at
                // 03:00, it stays today at 04:00.
                _nextDayChange = DateTime.Today.Add(manager.DayChangeTimeSpan);
                if (_nextDayChange <= DateTime.Now)
                    _nextDayChange = _nextDayChange.AddDays(1);
                _dayTimer.Start();
                // The manager is told the form is shown only after the status and both timers are
                // set up.
                manager.OnShown();
            };
        }

        /// <summary>
        /// Text, font and colour all come from the manager's CustomText, so the manager decides how
        /// each line looks.
        /// </summary>
        private static void ShowLine(Label label, CustomText text)
        {
            label.Text = text.Text;
            label.Font = text.Font;
            label.ForeColor = text.Color;
        }

        /// <summary>A label showing a CustomText property of the manager.</summary>
        private Label Line(string property, DockStyle dock)
        {
            // AutoSize is off and the height fixed at 26 px, which the panel heights above depend
            // on.
            Label label = new Label { Dock = dock, AutoSize = false, Height = 26 };
            // The same string is both the refresh key and the name of the manager property read
            // back, so it must match a manager property of type CustomText.
            OnRefresh(property, delegate { ShowLine(label, Property<CustomText>(property)); });
            return label;
        }

        /// <summary>A label showing a text property of the manager.</summary>
        private Label Info(string property, DockStyle dock)
        {
            // AutoEllipsis cuts long text with an ellipsis instead of wrapping it within the fixed
            // 24 px height.
            Label label = new Label { Dock = dock, AutoSize = false, Height = 24, AutoEllipsis = true };
            OnRefresh(property, delegate { label.Text = Property<string>(property); });
            return label;
        }

        /// <summary>
        /// Gives the label a hand cursor and runs the action on click; the same label is returned
        /// so calls can be nested.
        /// </summary>
        private static Label Clickable(Label label, Action click)
        {
            label.Cursor = Cursors.Hand;
            label.Click += delegate { click(); };
            return label;
        }

        /// <summary>The status images (A to D) of the servers; a click shows the whole status.</summary>
        private void ShowStatus(List<Information> status)
        {
            // A null status leaves the previously shown images in place.
            if (status == null)
                return;
            _status.Controls.Clear();
            // Status entry i is wired to handler i, so the order of the manager's list decides
            // which ShowWhole method a click calls.
            Action[] show = { _manager.ShowWholeInformationDataStatusImageA, _manager.ShowWholeInformationDataStatusImageB, _manager.ShowWholeInformationDataStatusImageC, _manager.ShowWholeInformationDataStatusImageD };
            // At most four images are shown: six entries give four images, and two entries give
            // two, leaving the C and D handlers unused.
            for (int i = 0; i < status.Count && i < show.Length; i++)
            {
                // Copying to a local gives each closure its own action; capturing i itself would
                // share one variable that ends past the last index.
                Action click = show[i];
                PictureBox image = new PictureBox { Image = status[i].Image, Size = new Size(24, 24), SizeMode = PictureBoxSizeMode.Zoom, Cursor = Cursors.Hand };
                new ToolTip().SetToolTip(image, status[i].Value);
                image.Click += delegate { click(); };
                _status.Controls.Add(image);
            }
        }

        private void Manager_DataCarrierViewWindowRequired(object sender, DataCarrierViewWindowEventArgs e)
        {
            // The manager carried by the event is cast to ISecondaryWindowManager, so it has to
            // implement that interface.
            PresentationLayerHelper.ShowSecondaryWindow(this, new SecondaryWindowEventArgs((ISecondaryWindowManager)e.Manager, null));
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            // Base handlers run first, then the manager receives the key, including keys caught
            // through KeyPreview.
            base.OnKeyPress(e);
            _manager.ProcessKeyPress(e);
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // The manager is asked only when nothing else has already cancelled the close; a false
            // answer from FinishProcess keeps the window open.
            base.OnFormClosing(e);
            if (!e.Cancel && !_manager.FinishProcess())
                e.Cancel = true;
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // Stops both timers and detaches the event, so the manager stops calling into this
            // form after it closes.
            _statusTimer.Stop();
            _dayTimer.Stop();
            _manager.DataCarrierViewWindowRequired -= Manager_DataCarrierViewWindowRequired;
            base.OnFormClosed(e);
        }
    }
}
