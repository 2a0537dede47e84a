/*
 * Tests play the cash desk window and every window it opens. Desk logs a user in, opens a shift
 * and hooks Answer and a recursive show handler onto the desk's manager. Show hooks itself and
 * Answer onto each child manager it is handed, so boxes and windows at any depth get answered. Do
 * presses a pad button by running an action through HelperClass.DoActionGeneric. Results are
 * checked through the desk's properties, the shift and configuration services, and files such as
 * the card reader's.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Torvozo.CashDeskServices;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using TorvoZo.Windows.Forms;
using Xunit;
using LoginView = Torvozo.CashDeskServices.LoginView;

namespace Torvozo.CashDeskApplication.Tests
{
    /// <summary>
    /// The jobs of the cash desk window besides the sale, through the pad's actions and the window
    /// managers against the back end stand-in, each on a new shift at DESK1. The test plays the
    /// windows: a message box is answered by the button queued (else its default), a window by the
    /// callback given, which returns the window's result.
    /// </summary>
    public class CashDeskDeskTests
    {
        /// <summary>
        /// Every message box's text and detail, trimmed, in the order the boxes appeared.
        /// </summary>
        private readonly List<string> _texts = new List<string>();
        /// <summary>
        /// Each box takes one queued answer whether or not it needs one, so answers must be queued
        /// in the order the boxes will appear.
        /// </summary>
        private readonly Queue<string> _answers = new Queue<string>();
        private ShiftView _shift;

        public CashDeskDeskTests()
        {
            // Every test depends on the shared preparation in CashDeskStartTests, and this check
            // makes each test fail at once without it.
            Assert.True(CashDeskStartTests.Prepared);
        }

        private static string CardReader
        {
            // The desk's card reader is a file, one card id per line; a card that is read and
            // ejected is removed from it.
            get { return Path.Combine(Environment.GetEnvironmentVariable("G7ROOT"), "Local", "CardReader", "DESK1"); }
        }

        private void Answer(object sender, StandardMessageBoxEventArgs e)
        {
            StandardMessageBoxParameter box = e.Parameters;
            _texts.Add((box.Text + " " + box.DetailText).Trim());
            string answer = _answers.Count > 0 ? _answers.Dequeue() : null;
            // Boxes with custom buttons take the button whose text equals the answer, or their
            // default button when no answer is queued; Single throws if no button has that text.
            if (box.CustomButtons != null && box.CustomButtons.Count > 0)
                box.CustomResult = answer == null ? box.DefaultCustomButton : box.CustomButtons.Single(b => b.Text == answer);
            else if (answer != null)
            {
                // A standard answer is an enum name such as "Cancel", and the next line asserts
                // that the box actually offered that button.
                e.Result = (StandardMessageBoxButtons)Enum.Parse(typeof(StandardMessageBoxButtons), answer);
                Assert.Equal(e.Result, box.StandardMessageBoxButtons & e.Result);
            }
            else
                e.Result = StandardMessageBoxButtons.OK;
        }

        /// <summary>The cash desk window of the user on a new shift; its windows shown by the callback.</summary>
        private CashDeskWindowManager Desk(string user, string password, Func<SecondaryWindowManager, Control, DialogResult> window)
        {
            // Each call logs in again and opens a new shift, kept in _shift for the checks.
            LoginView login = CashDeskStartTests.Login(user, password);
            _shift = ShiftServiceManager.MyInstance.CreateShift(login);
            CashDeskWindowManager desk = new CashDeskWindowManager(login, _shift);
            SecondaryWindowEventHandler show = null;
            // Show hooks itself onto each child manager, so a window opened from another window is
            // played the same way, and it stores the callback's result as that window's
            // DialogResult.
            show = (sender, e) =>
            {
                WindowManager manager = (WindowManager)e.Manager;
                manager.StandardMessageBoxRequired += Answer;
                manager.SecondaryWindowRequired += show;
                manager.DialogResult = window((SecondaryWindowManager)manager, e.Control);
            };
            desk.StandardMessageBoxRequired += Answer;
            desk.SecondaryWindowRequired += show;
            // Data carrier windows go through the same callback, with no control.
            desk.DataCarrierViewWindowRequired += (sender, e) => show(sender, new SecondaryWindowEventArgs((ISecondaryWindowManager)e.Manager, null));
            return desk;
        }

        /// <summary>A button of the pad for the action, pressed.</summary>
        private static void Do(CashDeskWindowManager desk, ActionPadActionEnum action, params string[] referenceIds)
        {
            // The enum name serves as both the action's id and its text, and referenceIds choose
            // the variant, for example TakeWithInitialStorage.
            HelperClass.DoActionGeneric(null, desk, desk.CashDeskPad, new ActionButton(new ActionInfoView(action.ToString(), action.ToString(), action) { ReferenceIds = referenceIds }));
        }

        [Fact]
        public void SaveAndExitClosesTheShiftWithTheAccountingDateChosen()
        {
            DialogResult dateChosen = DialogResult.Cancel;
            CashDeskWindowManager desk = Desk("anna", "1234", (window, control) =>
            {
                ((AccountingDateSelectionWindowManager)window).SelectedDateTime = new DateTime(2025, 3, 4);
                return dateChosen;
            });
            // On the first pass the date window is cancelled, so FinishProcess fails and the shift
            // keeps CloseDate at MinValue, meaning it is still open.
            _answers.Enqueue("Save and exit");
            Assert.False(desk.FinishProcess());
            Assert.Equal(DateTime.MinValue, ShiftServiceManager.MyInstance.GetShift(null, _shift.Id).CloseDate);

            // The callback reads dateChosen when it runs, so this change makes the second pass
            // confirm the date; the second answer confirms the closing.
            dateChosen = DialogResult.OK;
            _answers.Enqueue("Save and exit");
            _answers.Enqueue("Close the shift");
            Assert.True(desk.FinishProcess());
            ShiftView shift = ShiftServiceManager.MyInstance.GetShift(null, _shift.Id);
            Assert.NotEqual(DateTime.MinValue, shift.CloseDate);
            Assert.Equal(new DateTime(2025, 3, 4), shift.AccountingDate);
            // The confirmation box ends with the chosen accounting date in the short date format
            // of the current culture.
            Assert.Contains(_texts, t => t.StartsWith("Close the shift now?") && t.EndsWith("Accounting date: " + new DateTime(2025, 3, 4).ToShortDateString()));
            Assert.Equal("The shift is closed.", _texts.Last());
        }

        [Fact]
        public void LockedCashDeskOpensOnlyToAValidLoginOfItsUser()
        {
            CashDeskWindowManager desk = null;
            List<bool> locked = new List<bool>();
            desk = Desk("anna", "1234", (window, control) =>
            {
                LoginWindowManager login = (LoginWindowManager)window;
                locked.Add(desk.IsLocked);
                Assert.Equal("anna", login.Key);
                Assert.False(login.KeyEnabled);
                // The first login window is cancelled, which brings the locked box back; the
                // second rejects a wrong password before accepting the right one.
                if (locked.Count == 1)
                    return DialogResult.Cancel;
                login.Password = "9999";
                Assert.False(login.ConfirmLogin());
                login.Password = "1234";
                return login.ConfirmLogin() ? DialogResult.OK : DialogResult.Cancel;
            });
            _answers.Enqueue("Lock");
            Assert.False(desk.FinishProcess());
            // Both login windows open while the desk is locked, with the user's key filled in and
            // not editable.
            Assert.Equal(new[] { true, true }, locked);
            Assert.False(desk.IsLocked);
            Assert.Equal(new[] { "Leave the cash desk?", "The cash desk is locked.", "The cash desk is locked.", "The password is wrong." }, _texts);
        }

        [Fact]
        public void SupervisorMustBeAnotherUserThanTheCashier()
        {
            // Six entries feed three login windows over four presses, so one press opens no
            // window, and Assert.Empty at the end proves every entry was used.
            Queue<string> users = new Queue<string>(new[] { "anna", "1234", "chef", "chef", "chef", "chef" });
            CashDeskWindowManager desk = Desk("anna", "1234", (window, control) =>
            {
                LoginWindowManager login = (LoginWindowManager)window;
                login.Key = users.Dequeue();
                login.Password = users.Dequeue();
                return login.ConfirmLogin() ? DialogResult.OK : DialogResult.Cancel;
            });
            // The cashier's own login as supervisor is refused.
            Do(desk, ActionPadActionEnum.ConnectDisconnect);
            Assert.Equal(new[] { "The supervisor must be another user than the cashier." }, _texts);
            Do(desk, ActionPadActionEnum.ConnectDisconnect);
            Assert.Equal("Supervisor", desk.InformationDataMiddleLeft);
            Assert.Equal("Marc Chef", desk.InformationDataBottom);
            Do(desk, ActionPadActionEnum.ConnectDisconnect);
            Assert.Equal(_shift.StringRepresentation, desk.InformationDataBottom);
            // A shift closed meanwhile can't be opened for the supervisor, and the cashier stays.
            Assert.True(ShiftServiceManager.MyInstance.CloseShift(null, _shift).Value);
            // Once the shift has been closed through the service, connecting a supervisor is
            // refused and the cashier's shift stays shown.
            Do(desk, ActionPadActionEnum.ConnectDisconnect);
            Assert.Equal(_shift.StringRepresentation, desk.InformationDataBottom);
            Assert.Equal("Shift " + _shift.StringRepresentation + " is closed.", _texts.Last());
            Assert.Empty(users);
        }

        [Fact]
        public void MoneyMovementIsRecordedOnTheShift()
        {
            decimal amount = 0;
            List<CashDeskPresentationLayer.MoneyMovementTypeEnum> types = new List<CashDeskPresentationLayer.MoneyMovementTypeEnum>();
            CashDeskWindowManager desk = Desk("anna", "1234", (window, control) =>
            {
                MoneyWindowManager money = (MoneyWindowManager)window;
                types.Add(money.MoneyMovementType);
                money.Amount = amount;
                money.Comment = "Morning float";
                return DialogResult.OK;
            });
            // The first attempt with amount 0 is refused with a box; the second, with 200, is
            // accepted.
            Do(desk, ActionPadActionEnum.DoMoneyTakeTransaction, "TakeWithInitialStorage");
            amount = 200;
            Do(desk, ActionPadActionEnum.DoMoneyTakeTransaction, "TakeWithInitialStorage");
            Assert.Equal(new[] { "The amount must be positive." }, _texts);
            Assert.All(types, t => Assert.Equal(CashDeskPresentationLayer.MoneyMovementTypeEnum.OpeningFloat, t));
            string report = Path.GetTempFileName();
            ShiftServiceManager.MyInstance.GetShiftReport(null, _shift, ReportTypeEnum.DailyAction).ExportToDisk(CrystalDecisions.Shared.ExportFormatType.CrystalReport, report);
            // The exported report's first three lines are skipped and exactly one row must remain,
            // so the refused attempt left nothing on the shift. The second column is left out of
            // the comparison.
            string[] rows = File.ReadAllLines(report).Skip(3).ToArray();
            File.Delete(report);
            Assert.Single(rows);
            Assert.Equal(new[] { "CD1", "200", "OpeningFloat", "Morning float" }, rows[0].Split('\t').Where((cell, i) => i != 1));
        }

        [Fact]
        public void DeviceConfigurationIsSavedOnlyWhenItsDeviceAnswers()
        {
            string channel = "Local/NoFiscalDevice";
            CashDeskWindowManager desk = Desk("chef", "chef", (window, control) =>
            {
                // The callback is called twice per press: first for the settings level window,
                // recognised by its control, where CashDesk is chosen, then for the fiscal device
                // window itself.
                if (control != null)
                {
                    ListBox levels = control.Controls.OfType<ListBox>().Single();
                    levels.SelectedItem = levels.Items.Cast<ListItem>().Single(i => i.Id == "CashDesk");
                    return DialogResult.OK;
                }
                FiscalDeviceConfigurationWindowManager fiscalDevice = (FiscalDeviceConfigurationWindowManager)window;
                fiscalDevice.CommunicationChannel = channel;
                fiscalDevice.DeviceId = "FD1";
                return fiscalDevice.Confirm() ? DialogResult.OK : DialogResult.Cancel;
            });
            Do(desk, ActionPadActionEnum.ConfigurationFiscalDevice);
            // A channel where no device answers is refused with a box, and the cash desk level
            // keeps no channel.
            Assert.Equal(new[] { "The fiscal device FD1 does not answer on Local/NoFiscalDevice (no device at Local/NoFiscalDevice)." }, _texts);
            Assert.Null(FiscalDeviceConfigurationServiceManager.MyInstance.GetFiscalDeviceConfiguration(SettingsLevelEnum.CashDesk).CommunicationChannel);

            // The second channel, a file inside the test tree, is accepted and saved together with
            // the device id.
            channel = "Local/LocalIni/Workstation.INI";
            Do(desk, ActionPadActionEnum.ConfigurationFiscalDevice);
            FiscalDeviceConfigurationView saved = FiscalDeviceConfigurationServiceManager.MyInstance.GetFiscalDeviceConfiguration(SettingsLevelEnum.CashDesk);
            Assert.Equal(channel, saved.CommunicationChannel);
            Assert.Equal("FD1", saved.DeviceId);
        }

        [Fact]
        public void CardIsReadBackWithItsCustomerAndProductsThenShownAndEjected()
        {
            File.WriteAllText(CardReader, "CARD-1001\n");
            List<object[]> contents = new List<object[]>();
            CashDeskWindowManager desk = Desk("anna", "1234", (window, control) =>
            {
                IListWindowManager card = (IListWindowManager)window;
                contents.Add(card.Objects);
                card.SelectedObject = card.Objects[0];
                return DialogResult.OK;
            });
            // Reading card CARD-1001 sets the customer shown on the fourth line and adds two day
            // passes as one operation.
            Do(desk, ActionPadActionEnum.SelectB2CCustomerCategoryAndPriceCategoryFromReadedDataCarrier);
            Assert.Equal("Eva Brunner", desk.CurrentOperationData4thLine.Text);
            Assert.Equal(new[] { "2 x Day pass adult" }, desk.Operations.Select(o => o.Text));

            // The second action lists the card's two objects, and selecting the first adds the
            // same operation again; the card is then ejected, which empties the reader file.
            Do(desk, ActionPadActionEnum.GetOperationFromRFID);
            Assert.Equal(2, contents.Single().Length);
            Assert.Equal(new[] { "2 x Day pass adult", "2 x Day pass adult" }, desk.Operations.Select(o => o.Text));
            Assert.Empty(File.ReadAllText(CardReader));
            Assert.Empty(_texts);

            // A new desk with an empty reader and no window callback must only show that the card
            // cannot be read.
            Do(Desk("anna", "1234", null), ActionPadActionEnum.SelectB2CCustomerCategoryAndPriceCategoryFromReadedDataCarrier);
            Assert.Equal(new[] { "This card cannot be read." }, _texts);
        }

        [Fact]
        public void LeavingAndUpdatingWaitForTheTransaction()
        {
            CashDeskWindowManager desk = Desk("anna", "1234", (window, control) => DialogResult.OK);
            // An open operation blocks both leaving and the update, each with its own box, and no
            // restart is requested.
            desk.AddCurrentOperation();
            Assert.False(desk.FinishProcess());
            Do(desk, ActionPadActionEnum.UpdateClientSoftware);
            Assert.Equal(new[] { "The transaction must be paid or cancelled first.", "The transaction must be finished before the update." }, _texts);
            Assert.False(desk.ApplicationMustRestart);
        }

        [Fact]
        public void RecyclingCardsOneByOneCountsTheDeclinedCard()
        {
            File.WriteAllLines(CardReader, new[] { "CARD-3001", "CARD-1003", "CARD-3002", "CARD-1002", "CARD-3003" });
            CashDeskWindowManager desk = Desk("anna", "1234", (window, control) => DialogResult.OK);
            // The single Cancel answers the first box, the question about an already recycled
            // card. The run ends after the count box, leaving CARD-3003 unread in the reader file.
            _answers.Enqueue("Cancel");
            Do(desk, ActionPadActionEnum.RecycleDataCarriers);
            Assert.Equal(new[] { "The card is already recycled. Recycle it again?", "The card is spoilt.", "Recycled cards: 2/3." }, _texts);
            Assert.Equal(new[] { "CARD-3003" }, File.ReadAllLines(CardReader));
        }

        [Fact]
        public void FeedbackMailLetsAMalformedSenderBeTyped()
        {
            // The shipper address has no "@", and the test checks that the mail window lets the
            // sender be typed instead.
            EMailServiceManager.MyInstance.SetEMailConfiguration(new EMailConfigurationView { Level = SettingsLevelEnum.General, SMTPServerAddress = "localhost", ShipperAddress = "desk at torvozo", FeedbackEMailAddress = "feedback@torvozo.example" });
            EMailWindowManager mail = null;
            CashDeskWindowManager desk = Desk("anna", "1234", (window, control) =>
            {
                mail = (EMailWindowManager)window;
                return DialogResult.Cancel;
            });
            Do(desk, ActionPadActionEnum.SendMail);
            // The sender field is left empty and editable, while the recipient is fixed to the
            // configured feedback address and cannot be edited.
            Assert.True(mail.AddressFromEnabled);
            Assert.Equal(string.Empty, mail.AddressFrom);
            Assert.False(mail.AddressToEnabled);
            Assert.Equal("feedback@torvozo.example", mail.AddressTo);
            Assert.Equal("Cash desk feedback", mail.Subject);
        }
    }
}
