/*
 * Tests run the loader's private start-up stages one at a time through reflection on its single
 * instance, and exercise the configuration and login window managers directly. The static Prepare
 * writes an update version into the server file and writes a local configuration file, once,
 * before any test of either class uses the services. Each stage takes its inputs and out values in
 * an object array, so results are read back from array slots after the call. Answering runs a
 * WinForms timer that clicks a named button on every modal box, so stages that block on message
 * boxes can finish.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using TorvoZo.Windows.Forms;
using Xunit;
using LoginView = Torvozo.CashDeskServices.LoginView;

namespace Torvozo.CashDeskApplication.Tests
{
    /// <summary>
    /// The start-up of the cash desk on the test tree (G7ROOT), through the stages of its loader
    /// and its window managers, against the back end stand-in: cash desk DESK1 configured, the
    /// automatic logon of luc, the coder configured, a customer display that does not answer, a
    /// software update offered.
    /// </summary>
    public class CashDeskStartTests
    {
        /// <summary>
        /// A static field initializer runs before the first read of Prepared, so the files are
        /// written once even though both test classes read the field.
        /// </summary>
        internal static readonly bool Prepared = Prepare();
        private static readonly string Root = Environment.GetEnvironmentVariable("G7ROOT");

        private static bool Prepare()
        {
            string root = Environment.GetEnvironmentVariable("G7ROOT");
            string server = Path.Combine(root, "CashDesk", "CashDeskServer.xml");
            // Replace only changes an empty UpdateVersion attribute, to 1.1, so the loader sees an
            // update on offer. A file that already holds a value is rewritten unchanged.
            File.WriteAllText(server, File.ReadAllText(server).Replace("UpdateVersion=\"\"", "UpdateVersion=\"1.1\""));
            // CreateDirectory does nothing when the folder already exists.
            Directory.CreateDirectory(Path.Combine(root, "Local", "LocalIni"));
            // Save overwrites any earlier file. The sections configure the on-line server,
            // issuing, a customer display on a channel with no device, and an automatic logon.
            new XElement("CashDeskLocal",
                new XElement("OnLineConfiguration", new XAttribute("UseStandardConfiguration", true), new XAttribute("StandardConfigurationServer", "localhost"), new XAttribute("StandardConfigurationPortNumber", 8500),
                    new XAttribute("StandardConfigurationTimeoutInSeconds", 30), new XAttribute("ClientShortName", "DESK1"), new XAttribute("ClientUserShortName", "desk1"), new XAttribute("ClientUserPassword", "desk1pw"), new XAttribute("PointOfSaleShortName", "VALLEY")),
                new XElement("IssuingConfiguration", new XAttribute("Level", "CashDesk"), new XAttribute("ConnectionProtocol", "TCP"), new XAttribute("RegionId", "VALLEY"), new XAttribute("RegionPassword", "region"), new XAttribute("ReaderId", "READER1"), new XAttribute("ReaderPassword", "reader")),
                new XElement("CustomerDisplayConfiguration", new XAttribute("CommunicationChannel", "Local/NoDisplay"), new XAttribute("DeviceId", "POLE1")),
                new XElement("AutoLogon", new XAttribute("Id", "luc"), new XAttribute("SaleProfilePassword", "5678")))
                .Save(Path.Combine(root, "Local", "LocalIni", "CashDesk.xml"));
            return true;
        }

        public CashDeskStartTests()
        {
            Assert.True(Prepared);
        }

        /// <summary>Runs a stage of the loader (a private method) with its arguments; out arguments come back in them.</summary>
        private static object Stage(string name, object[] arguments)
        {
            // Invoke copies the values of out parameters back into the arguments array, and it
            // returns null for a void stage.
            return typeof(CashDeskLoader).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(CashDeskLoader.MyInstance, arguments);
        }

        /// <summary>Runs the action and answers each message box it shows with the button of that text; returns the texts shown.</summary>
        private static List<string> Answering(string button, Action action)
        {
            List<string> texts = new List<string>();
            // A WinForms timer ticks only while this thread pumps messages, which a modal box's
            // own loop does, so Tick runs while action is blocked on a box.
            using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 })
            {
                timer.Tick += delegate
                {
                    // ToList takes a snapshot because clicking a button closes its box and changes
                    // OpenForms.
                    foreach (Form box in System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f.Visible && f.Modal).ToList())
                    {
                        Button answer = box.Controls.OfType<Button>().FirstOrDefault(b => b.Text == button);
                        // A box without the wanted button is left alone, so an outer Answering
                        // with another button can still answer it.
                        if (answer == null)
                            continue;
                        // Empty labels are dropped and the rest are joined with spaces to form the
                        // recorded text.
                        texts.Add(string.Join(" ", box.Controls.OfType<Label>().Select(l => l.Text).Where(t => t.Length > 0).ToArray()));
                        answer.PerformClick();
                    }
                };
                timer.Start();
                // Disposing the timer at the end of the using block stops the clicking.
                action();
            }
            return texts;
        }

        internal static LoginView Login(string user, string password)
        {
            LoginView login = new LoginView { Id = user, SaleProfilePassword = password };
            Assert.Equal(LoginValidationValueEnum.Ok_0, LoginServiceManager.MyInstance.ValidateLogin(login).Value);
            return login;
        }

        [Fact]
        public void StartUpWarmsUpTheReportsAndOffersTheUpdate()
        {
            // The preload worker runs synchronously on this thread, with a null sender.
            Stage("_workerPreLoadCrystalReports_DoWork", new object[] { null, new DoWorkEventArgs(null) });
            object[] arguments = { "Cash desk", false };
            // Slot 1 is the stage's out flag; declining the update leaves it false, so start-up
            // goes on.
            List<string> texts = Answering("No", delegate { Stage("HandleSoftwareUpdate", arguments); });
            Assert.Contains(texts, t => t.Contains("new version"));
            Assert.False((bool)arguments[1]);
        }

        [Fact]
        public void OnLineConfigurationWindowChecksTheConfiguration()
        {
            OnLineConfigurationView configuration = OnLineServiceManager.MyInstance.GetOnLineConfiguration();
            configuration.StandardConfigurationServer = "otherhost";
            List<string> messages = new List<string>();
            using (OnLineConfigurationWindowManager manager = new OnLineConfigurationWindowManager(configuration, true))
            {
                manager.StandardMessageBoxRequired += (sender, e) => messages.Add(e.Parameters.Text);
                // Each failed check raises a message, so the messages list grows in the order of
                // the checks.
                Assert.Equal(OnLineConfigurationValidityEnum.InvalidStandardConfigurationServer, manager.IsOnLineConfigurationValid());
                manager.StandardConfigurationServer = "localhost";
                manager.ClientUserPassword = "wrong";
                Assert.Equal(OnLineConfigurationValidityEnum.InvalidClientUserPassword, manager.IsOnLineConfigurationValid());
                manager.ClientUserPassword = "desk1pw";
                Assert.Equal(OnLineConfigurationValidityEnum.Valid, manager.IsOnLineConfigurationValid());
                OnLineService service = manager.StandardConfigurationOnLineServices[0];
                service.PortNumber = 0;
                // Port 0 lies outside 1 to 65535.
                Assert.Equal(OnLineServiceValidityEnum.InvalidPortNumber, manager.IsOnLineServiceValid(service));
            }
            Assert.Equal(new[] { "No server answers at otherhost.", "The password of the client user is wrong.", "Sale: the port must be between 1 and 65535." }, messages);
        }

        [Fact]
        public void ValidStoredOnLineConfigurationPassesWithoutWindow()
        {
            object[] arguments = { OnLineConfigurationValidationValueEnum.Ok_0, "Cash desk", false };
            // A stored configuration that validated Ok_0 returns null, shows no window and leaves
            // the flag in slot 2 false.
            Assert.Null(Stage("HandleOnLineConfiguration", arguments));
            Assert.False((bool)arguments[2]);
        }

        [Fact]
        public void AutomaticLogonLogsInInItsCulture()
        {
            // The stage switches the UI culture to the logged-in user's culture, so the previous
            // one is kept and restored in finally for later tests.
            CultureInfo culture = Thread.CurrentThread.CurrentUICulture;
            object[] arguments = { LoginValidationValueEnum.Ok_0, "Cash desk", null, false };
            try
            {
                Assert.Null(Stage("HandleLogin", arguments));
                Assert.Equal("fr-CH", Thread.CurrentThread.CurrentUICulture.Name);
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = culture;
            }
            // Slot 2 receives the login made by the automatic logon.
            Assert.Equal("U2", ((LoginView)arguments[2]).UserId);
            Assert.False((bool)arguments[3]);
        }

        [Fact]
        public void LoginWindowRefusesAWrongPasswordAndStays()
        {
            List<string> messages = new List<string>();
            using (LoginWindowManager manager = new LoginWindowManager(null, null, LoginWindowManager.LoginWindowManagerUsageEnum.NormalLogin))
            {
                manager.StandardMessageBoxRequired += (sender, e) => messages.Add(e.Parameters.Text);
                manager.Key = "anna";
                manager.Password = "9999";
                // A wrong password returns false, moves the focus to the password field and leaves
                // DialogResult at Cancel.
                Assert.False(manager.ConfirmLogin());
                Assert.Equal(Controls4LoginWindowEnum.Pswd, manager.FocusedControl);
                Assert.Equal(DialogResult.Cancel, manager.DialogResult);
                manager.Password = "1234";
                Assert.True(manager.ConfirmLogin());
                Assert.Equal("U1", manager.ValidatedLogin.UserId);
            }
            Assert.Equal(new[] { "The password is wrong." }, messages);
        }

        [Fact]
        public void IssuingIsCheckedTheFirmwareUpdatedAndTheDisplayAskedToRetry()
        {
            object[] arguments = { IssuingConfigurationValidationValueEnum.Ok_0, "Cash desk", false };
            Assert.Null(Stage("HandleIssuingConfiguration", arguments));
            LoginView login = Login("anna", "1234");
            // Nested Answering calls answer both kinds of box: the inner timer clicks OK and the
            // outer clicks Yes, and each skips boxes that lack its button.
            Answering("Yes", delegate { Answering("OK", delegate { Stage("HandleFirmwaresUpdate", new object[] { "Cash desk", login }); }); });
            Assert.Equal("2.1", IssuingServiceManager.MyInstance.GetIssuingDeviceInformations().VersionString);
            // Cancel ends the display's retry loop, so the only text recorded is the one failure.
            List<string> texts = Answering("Cancel", delegate { Stage("HandleCustomerDisplay", new object[] { "Cash desk", login }); });
            Assert.Equal(new[] { "The customer display POLE1 does not answer on Local/NoDisplay (no device at Local/NoDisplay)." }, texts);
        }

        [Fact]
        public void ShiftOfTheLoginIsOpenedAnotherOneEndsTheProgramAndNoneIsCreated()
        {
            // The slots are the title, the login, the out shift and two flags; slot 4 reports that
            // the program must end.
            object[] arguments = { "Cash desk", Login("anna", "1234"), null, false, false };
            Stage("HandleShift", arguments);
            Assert.Equal("SHIFT-3", ((ShiftView)arguments[2]).Id);
            Assert.False((bool)arguments[4]);

            arguments = new object[] { "Cash desk", Login("luc", "5678"), null, false, false };
            // While the shift opened above is still open at this desk, another user gets no shift
            // and the program is told to end.
            List<string> texts = Answering("OK", delegate { Stage("HandleShift", arguments); });
            Assert.Null(arguments[2]);
            Assert.True((bool)arguments[4]);
            Assert.Equal(new[] { "Shift DESK1 Anna Keller 03/03 of Anna Keller is still open at this cash desk." }, texts);

            OnLineConfigurationView configuration = OnLineServiceManager.MyInstance.GetOnLineConfiguration();
            OnLineServiceView[] services = OnLineServiceManager.MyInstance.GetOnLineServices(configuration);
            // The configuration is switched to another client and point of sale, where the same
            // user gets a shift of that cash desk.
            configuration.ClientShortName = "DESK2";
            configuration.ClientUserShortName = "desk2";
            configuration.ClientUserPassword = "desk2pw";
            configuration.PointOfSaleShortName = "SUMMIT";
            Assert.True(OnLineServiceManager.MyInstance.SetOnLineConfiguration(configuration, services).AllIsOK);
            try
            {
                arguments = new object[] { "Cash desk", Login("luc", "5678"), null, false, false };
                Stage("HandleShift", arguments);
                Assert.Equal("CD2", ((ShiftView)arguments[2]).CashDeskId);
                Assert.Equal("U2", ((ShiftView)arguments[2]).UserId);
            }
            finally
            {
                // The original client is restored in finally so that later tests see the prepared
                // configuration.
                configuration.ClientShortName = "DESK1";
                configuration.ClientUserShortName = "desk1";
                configuration.ClientUserPassword = "desk1pw";
                configuration.PointOfSaleShortName = "VALLEY";
                OnLineServiceManager.MyInstance.SetOnLineConfiguration(configuration, services);
            }
        }

        [Fact]
        public void CashDeskWindowOpensOnTheShift()
        {
            LoginView login = Login("anna", "1234");
            ShiftView shift = ShiftServiceManager.MyInstance.GetCurrentShift(login);
            using (Torvozo.CashDeskApplication.CashDeskWindowManager manager = new Torvozo.CashDeskApplication.CashDeskWindowManager(login, shift))
            using (FormCashDesk form = new FormCashDesk(manager))
            {
                // CreateControl builds the form's controls, so the manager's labels are filled
                // before they are read.
                form.CreateControl();
                Assert.Equal("Anna Keller", manager.Connection2ndLine.Text);
                Assert.Equal("Winter season  -  Torvozo Valley Lifts", manager.Connection1stLine.Text);
                Assert.Equal("Shift turnover: CHF 0.00", manager.InformationDataTopRight);
                Assert.Equal("CHF 62.00", manager.CurrentOperationPrice.Text);
                Assert.Empty(manager.Operations);
            }
        }
    }
}
