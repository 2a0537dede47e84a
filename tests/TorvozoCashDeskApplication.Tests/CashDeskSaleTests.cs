/*
 * Tests drive a sale through a cash desk window manager built for one validated login and its
 * shift, with every message box answered No and its text kept in _messages, and every secondary
 * window kept in _windows. Pad clicks are replayed by calling the manager's private click handler
 * through reflection, with the button found by its caption on a visible panel, while keystrokes go
 * through ProcessKeyPress. xUnit builds a fresh instance, and so a fresh manager, for each test,
 * and Dispose releases it afterwards. Assertions read the manager's labels, its operations and the
 * recorded messages.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.Services;
using TorvoZo.Windows.Forms;
using Xunit;
using LoginView = Torvozo.CashDeskServices.LoginView;
using Manager = Torvozo.CashDeskApplication.CashDeskWindowManager;

namespace Torvozo.CashDeskApplication.Tests
{
    /// <summary>
    /// The sale in the cash desk window of anna, on a shift of its own (the closed SHIFT-1), through
    /// the action pad's buttons as the window hands them on and the window's own calls, against the
    /// back end stand-in's seeded catalog. Message boxes are answered No and recorded.
    /// </summary>
    public class CashDeskSaleTests : IDisposable
    {
        private readonly LoginView _login;
        private readonly ShiftView _shift;
        private readonly Manager _manager;
        private readonly List<string> _messages = new List<string>();
        private readonly List<ISecondaryWindowManager> _windows = new List<ISecondaryWindowManager>();

        public CashDeskSaleTests()
        {
            // Reading Prepared makes CashDeskStartTests write its configuration files before any
            // service is called here, so this class does not depend on the order in which test
            // classes run.
            Assert.True(CashDeskStartTests.Prepared);
            _login = new LoginView { Id = "anna", SaleProfilePassword = "1234" };
            // The validation result is not checked here, unlike CashDeskStartTests.Login, which
            // asserts Ok_0.
            LoginServiceManager.MyInstance.ValidateLogin(_login);
            _shift = ShiftServiceManager.MyInstance.GetShift(_login, "SHIFT-1");
            _manager = new Manager(_login, _shift);
            // Answering No decides several outcomes below: the high-quantity line is not added,
            // and the pending order is not left open.
            _manager.StandardMessageBoxRequired += delegate(object sender, StandardMessageBoxEventArgs e)
            {
                _messages.Add(e.Parameters.Text);
                e.Result = StandardMessageBoxButtons.No;
            };
            // This handler only records the window and answers nothing, so a test that needs an
            // answer adds its own handler, which runs after this one.
            _manager.SecondaryWindowRequired += delegate(object sender, SecondaryWindowEventArgs e) { _windows.Add(e.Manager); };
        }

        public void Dispose()
        {
            _manager.Dispose();
        }

        private IEnumerable<ActionButton> Buttons
        {
            // The pad's direct children are panels with the buttons one level below them;
            // SelectMany flattens the buttons of every panel, hidden ones included.
            get { return _manager.CashDeskPad.Controls.Cast<Control>().SelectMany(p => p.Controls.OfType<ActionButton>()); }
        }

        private ActionButton Button(string text)
        {
            // The match uses ActionInfoView.Text rather than the caption, because a caption can
            // carry a second line, such as the chosen category. The Parent.Visible test picks the
            // copy on the panel that is shown, and First throws when no such button exists.
            return Buttons.First(b => ((ActionInfoView)b.ActionInfo).Text == text && b.Parent.Visible);
        }

        /// <summary>Presses a button of the panel shown as the pad hands the click to the window's manager.</summary>
        private void Press(string text)
        {
            // The button is passed as the sender; an exception in the handler reaches the test
            // wrapped in a TargetInvocationException.
            typeof(Manager).GetMethod("CashDeskPad_ButtonClicked", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(_manager, new object[] { Button(text), EventArgs.Empty });
        }

        private void Key(char key)
        {
            _manager.ProcessKeyPress(new KeyPressEventArgs(key));
        }

        [Fact]
        public void AddingAndDeletingOperationsChangesTheAmount()
        {
            // With nothing chosen, the default operation is added at quantity 1, CHF 62.00.
            _manager.AddCurrentOperation();
            Assert.Equal("CHF 62.00", _manager.TransactionAmountValue.Text);
            // Quantity 3 gives 3 x 62.00 = 186.00, so the total becomes 62.00 + 186.00 = 248.00.
            Press("3");
            Press("Add");
            Assert.Equal(new[] { "1 x Day pass adult    CHF 62.00", "3 x Day pass adult    CHF 186.00" }, _manager.Operations.Select(o => o.ToString()));
            Assert.Equal("CHF 248.00", _manager.TransactionAmountValue.Text);

            _manager.SelectedOperation = _manager.Operations[0];
            // The Delete flag is masked out of EnabledActions; it is set only once a line is
            // selected.
            Assert.NotEqual(0, (int)(_manager.EnabledActions & EnabledActions4CashDeskWindowEnum.EnableButtonDelete));
            // Removing the 62.00 line by its Identifier leaves 186.00.
            _manager.DeleteOperation(_manager.Operations[0].Identifier);
            Assert.Equal("CHF 186.00", _manager.TransactionAmountValue.Text);
            Assert.Single(_manager.Operations);
            Assert.Empty(_messages);
        }

        [Fact]
        public void EditingALineOfOtherCategoriesTakesBackItsProduct()
        {
            Press("Catalog");
            Press("Sledging");
            Press("Category");
            Press("Rentals");
            Press("3");
            Press("Add");
            Press("Catalog");
            Press("Lift tickets");
            Press("Validity");
            Press("6 days");
            // The first line was added from another category, and the pad has since moved on to a
            // lift ticket; editing that line puts its own product and price back and keeps Add
            // enabled.
            _manager.EditOperation(_manager.Operations[0].Identifier);
            Assert.Equal("Product" + Environment.NewLine + "Sledge rental", Button("Product").Text);
            Assert.Equal("CHF 45.00", _manager.CurrentOperationPrice.Text);
            Assert.True(Button("Add").Enabled);
        }

        [Fact]
        public void QuantityKeysTakeDigitsWithinTheFilterAndZeroResets()
        {
            // Digits append, so 2 then 5 gives 25. The 7 is then refused by the quantity filter,
            // and so is the decimal point.
            Key('2');
            Key('5');
            Assert.Equal("25", _manager.CurrentOperationQuantity.Text);
            Key('7');
            Key('.');
            Assert.Equal("25", _manager.CurrentOperationQuantity.Text);
            // 25 x 62.00 = 1,550.00.
            Assert.Equal("CHF 1,550.00", _manager.CurrentOperationPrice.Text);
            Assert.False(Button(".").Enabled);

            // The high-quantity question is answered No, so nothing is added.
            _manager.AddCurrentOperation();
            Assert.Equal(new[] { "This quantity is high. Add it anyway?" }, _messages);
            Assert.Empty(_manager.Operations);

            // A pad 0 resets the quantity to 1 instead of appending, and the next digit replaces
            // that 1.
            Press("0");
            Assert.Equal("1", _manager.CurrentOperationQuantity.Text);
            Press("4");
            Assert.Equal("4", _manager.CurrentOperationQuantity.Text);
        }

        [Fact]
        public void PaymentEndsTheTransactionAndTheNextOneStarts()
        {
            // The turnover is read first so that the later check is relative to it.
            decimal turnover = ShiftServiceManager.MyInstance.GetShiftTurnoverInMainCurrency(_login, _shift);
            Press("Validity");
            Press("6 days");
            Press("Add");
            Press("Cash");
            // The discount is 5% of 310.00 = 15.50, and cash settles the remaining 294.50.
            Assert.Equal(new[] { "1 x 6-day pass adult    CHF 310.00", "1 x Discount 5%    CHF -15.50", "Cash    CHF -294.50" }, _manager.Operations.Select(o => o.ToString()));
            Assert.True(_manager.ShowTransactionEnd);
            Assert.IsType<CashDeskPresentationLayer.ReportsWindowManager>(_windows.Single());

            string ended = _manager.Operations[0].TransactionIdentifier;
            // The follow-up timer's handler is called directly instead of waiting for the timer;
            // it closes the transaction and starts the next one.
            typeof(Manager).GetMethod("tmrFollowUp_Tick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(_manager, new object[] { null, EventArgs.Empty });
            Assert.True(TransactionServiceManager.MyInstance.GetTransaction(_login, ended).Closed);
            Assert.Equal(turnover + 294.50m, ShiftServiceManager.MyInstance.GetShiftTurnoverInMainCurrency(_login, _shift));
            Assert.Equal("Adult 1 day", _manager.CurrentOperationData1stLine.Text);

            // Paying by card on the new, empty transaction only raises the zero-amount message.
            Press("Card");
            Assert.Equal(new[] { "The amount due is 0.00." }, _messages);
            Assert.Empty(_manager.Operations);
        }

        [Fact]
        public void UnpaidOrderIsNotClosedAndTheSaleGoesOn()
        {
            // Added after the constructor's handler, so it runs second and answers the object pad
            // with ORD-1 and OK.
            _manager.SecondaryWindowRequired += delegate(object sender, SecondaryWindowEventArgs e)
            {
                PresentationLayer.ObjectPadWindowManager pad = (PresentationLayer.ObjectPadWindowManager)e.Manager;
                pad.SelectedIds = new object[] { "ORD-1" };
                pad.DialogResult = DialogResult.OK;
            };
            Press("Orders");
            Press("Pending orders");
            Press("Back");
            Assert.True(Button("Add").Enabled);
            Assert.Empty(_manager.Operations);
            // Both prompts are answered No, which keeps the order closed, and the sale continues
            // with no lines.
            Assert.Equal(new[] { "Leave this order open?", "The order is not paid." }, _messages);
        }

        [Fact]
        public void ButtonsReachTheirHandlersAndShowTheirStates()
        {
            Press("Catalog");
            // The Catalog panel lists its categories followed by Back.
            Assert.Equal(new[] { "Lift tickets", "Sledging", "Back" }, _manager.CashDeskPad.CurrentPanel.Controls.Cast<Control>().Select(b => b.Text));
            Press("Sledging");
            Assert.Equal("Catalog" + Environment.NewLine + "Sledging", Button("Catalog").Text);

            Press("Options");
            Press("Tomorrow");
            // The first press sets Tomorrow, with the date on the caption's second line, and the
            // second press blocks it.
            Assert.True(Button("Tomorrow").Pressed);
            // Only index 1 is read, so the caption's line break can be "\r\n" without changing the
            // date part.
            Assert.Equal(DateTime.Today.AddDays(1).ToShortDateString(), Button("Tomorrow").Text.Split('\n')[1]);
            Press("Tomorrow");
            Assert.True(Button("Tomorrow").Blocked);
            // Choosing this medium presses Keycard and disables Time.
            Press("Swatch");
            Assert.True(Button("Keycard").Pressed);
            Assert.False(Button("Time").Enabled);
            Assert.True(Button("Help").Enabled);
            // Help is enabled only while the help file exists. Moving the file and reopening
            // Options shows Help disabled, and the finally block moves the file back even if an
            // assertion fails.
            string help = System.IO.Path.Combine(Environment.GetEnvironmentVariable("G7ROOT"), "CashDesk", "Help", "CashDesk.txt");
            System.IO.File.Move(help, help + ".moved");
            try
            {
                Press("Back");
                Assert.True(Button("Customer").Enabled);
                Press("Options");
                Assert.False(Button("Help").Enabled);
            }
            finally
            {
                System.IO.File.Move(help + ".moved", help);
            }
        }
    }
}
