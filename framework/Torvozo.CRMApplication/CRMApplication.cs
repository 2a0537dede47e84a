using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Torvozo.CashDeskServices;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using TorvoZo.Windows.Forms;
using CashDeskLoginView = Torvozo.CashDeskServices.LoginView;
using LoginView = Torvozo.Services.LoginView;

namespace Torvozo.CRMApplication
{
    /// <summary>
    /// The customer side of the cash desk: rights, customers by card, and the letters of the
    /// orders: a letter is the order's text written into the folder of the letter configuration
    /// (LetterConfiguration Folder of Local/LocalIni/Letters.xml, relative to the installation;
    /// Shared/Letters when none is set).
    /// </summary>
    public static class CRMApplicationHelper
    {
        private static bool Allowed(LoginView login, string function)
        {
            return ApplicationServiceManager.MyInstance.IsFunctionAllowed(login, function).Value;
        }

        public static bool IsB2CCustomerObjectPadAllowed(LoginView login) { return Allowed(login, "B2CCustomerObjectPad"); }
        public static bool IsB2CCustomerSelectionAllowed(LoginView login) { return Allowed(login, "B2CCustomerSelection"); }
        public static bool IsGroupWizardAllowed(LoginView login) { return Allowed(login, "GroupWizard"); }
        public static bool IsLetterConfigurationModificationAllowed(LoginView login) { return Allowed(login, "LetterConfiguration"); }
        public static bool IsOrderObjectPadAllowed(LoginView login) { return Allowed(login, "OrderObjectPad"); }
        public static bool IsOrderReportAllowed(LoginView login) { return Allowed(login, "OrderReport"); }

        public static bool WarnIfNullOnB2CCustomerSelection(LoginView login)
        {
            return true;
        }

        public static string GetB2CCustomerIdFromCardId(LoginView login, string cardId)
        {
            B2CCustomerView customer = B2CCustomerServiceManager.MyInstance.GetB2CCustomers(null, null, null, null).FirstOrDefault(c => !string.IsNullOrEmpty(cardId) && c.CardId == cardId);
            return customer == null ? null : customer.Id;
        }

        /// <summary>A card carries one customer: it may be given to this customer when no other one has it.</summary>
        public static ValidationView ValidateCardForB2CCustomer(LoginView login, string cardId, string b2cCustomerId)
        {
            string owner = GetB2CCustomerIdFromCardId(login, cardId);
            return owner == null || owner == b2cCustomerId ? new ValidationView(true) : new ValidationView(false, "This card belongs to another customer.");
        }

        public static ValidationView StopOrderCapture(LoginView login, string orderId)
        {
            return OrderServiceManager.MyInstance.GetOrder(null, orderId) == null ? new ValidationView(false, "The order is unknown.") : new ValidationView(true);
        }

        private static string Root
        {
            get { return Environment.GetEnvironmentVariable("G7ROOT") ?? string.Empty; }
        }

        private static string LetterConfigurationFile
        {
            get { return Path.Combine(Path.Combine(Path.Combine(Root, "Local"), "LocalIni"), "Letters.xml"); }
        }

        private static string LettersFolder
        {
            get { return File.Exists(LetterConfigurationFile) ? (string)XElement.Load(LetterConfigurationFile).Attribute("Folder") : Path.Combine("Shared", "Letters"); }
        }

        private static string Letters
        {
            get { return Path.Combine(Root, LettersFolder ?? string.Empty); }
        }

        /// <summary>The letters can be written: their folder is set and can be made.</summary>
        private static ValidationView ValidateLetterConfiguration()
        {
            try
            {
                if (string.IsNullOrEmpty(LettersFolder))
                    return new ValidationView(false, "The folder of the letters is not configured.");
                Directory.CreateDirectory(Letters);
                return new ValidationView(true);
            }
            catch (Exception exception)
            {
                if (!(exception is IOException || exception is UnauthorizedAccessException || exception is ArgumentException || exception is NotSupportedException))
                    throw;
                return new ValidationView(false, "The letters cannot be written into " + Letters + ": " + exception.Message);
            }
        }

        public static ValidationView ValidateManualLetterConfiguration()
        {
            return ValidateLetterConfiguration();
        }

        public static ValidationView ValidateAutomaticLetterConfiguration()
        {
            return ValidateLetterConfiguration();
        }

        /// <summary>The letter configuration dialog: its folder is stored when confirmed, then checked.</summary>
        public static void ShowLetterConfiguration(WindowManager owner)
        {
            using (LetterConfigurationWindowManager manager = new LetterConfigurationWindowManager(owner.TitleText, LettersFolder))
            {
                owner.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(manager, null));
                if (manager.DialogResult != DialogResult.OK)
                    return;
                Directory.CreateDirectory(Path.GetDirectoryName(LetterConfigurationFile));
                new XElement("LetterConfiguration", new XAttribute("Folder", manager.Folder ?? string.Empty)).Save(LetterConfigurationFile);
                Torvozo.Application.HelperClass.ShowValidationViewMessage(owner, ValidateLetterConfiguration());
            }
        }

        public static void ProduceLettersAfterEachProducedOrder(WindowManager owner, LoginView login, string orderId)
        {
            ProduceLettersAtOrdersProductionEnd(owner, login, new[] { orderId });
        }

        public static void ProduceLettersAtOrdersProductionEnd(WindowManager owner, LoginView login, string[] orderIds)
        {
            Directory.CreateDirectory(Letters);
            foreach (string orderId in orderIds ?? new string[0])
            {
                OrderView order = OrderServiceManager.MyInstance.GetOrder(null, orderId);
                if (order != null)
                    File.WriteAllText(Path.Combine(Letters, order.Id + ".txt"), order.StringRepresentation + Environment.NewLine);
            }
        }
    }

    /// <summary>The letter configuration: the folder the letters are written into, relative to the installation.</summary>
    public class LetterConfigurationWindowManager : SecondaryWindowManager
    {
        public LetterConfigurationWindowManager(string title, string folder)
        {
            TitleText = title;
            ControlHeader = "Letters";
            Folder = folder;
            DialogResult = DialogResult.Cancel;
        }

        [DisplayName("Letters folder")]
        public string Folder { get; set; }
    }

    public class B2CCustomerListWindowManager : ListWindowManager
    {
        public B2CCustomerListWindowManager(LoginView login, object[] objects) : base("Customers", objects) { }
    }

    /// <summary>The pad of customers; the family chosen is the one of the customer chosen.</summary>
    public class B2CCustomerObjectPadWindowManager : ObjectPadWindowManager
    {
        public B2CCustomerObjectPadWindowManager(LoginView login, bool cardCapture)
            : this(B2CCustomerServiceManager.MyInstance.GetB2CCustomers(null, null, null, null))
        {
        }

        protected B2CCustomerObjectPadWindowManager(B2CCustomerView[] customers) : base("Customers", customers)
        {
        }

        /// <summary>A card read in the pad (none: the pad reads no card).</summary>
        public string CapturedCardId { get; protected set; }

        public string SelectedFamilyId
        {
            get
            {
                B2CCustomerView customer = SelectedIds == null || SelectedIds.Length == 0 ? null : B2CCustomerServiceManager.MyInstance.GetB2CCustomer(null, (string)SelectedIds[0]);
                return customer == null ? null : customer.FamilyId;
            }
        }
    }

    public class B2CFamilyMembersObjectPadWindowManager : B2CCustomerObjectPadWindowManager
    {
        public B2CFamilyMembersObjectPadWindowManager(LoginView login, string familyId)
            : base(B2CCustomerServiceManager.MyInstance.GetB2CCustomers(null, null, null, null).Where(c => c.FamilyId == familyId).ToArray())
        {
        }
    }

    /// <summary>The sheet of a customer.</summary>
    public class B2CCustomerPropertySheetWindowManager : SecondaryWindowManager
    {
        public B2CCustomerPropertySheetWindowManager(CashDeskLoginView login, string b2cCustomerId)
        {
            B2CCustomerView customer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, b2cCustomerId);
            TitleText = "Customer";
            ControlHeader = customer == null ? string.Empty : customer.StringRepresentation;
            DefinitionText = customer == null ? string.Empty : customer.Id;
        }
    }

    /// <summary>
    /// The pad of the orders and order payments not closed, several chosen: a pending order chosen
    /// alone is captured into the transaction (to be changed at the desk), else those chosen are
    /// closed one by one.
    /// </summary>
    public class OrderObjectPadWindowManager : ObjectPadWindowManager
    {
        public OrderObjectPadWindowManager(LoginView login)
            : base("Orders", OrderServiceManager.MyInstance.GetOrders(login, null).Cast<BaseView>().Concat(OrderServiceManager.MyInstance.GetOrderPayments(login)))
        {
            base.SelectedIds = new object[0];
        }

        /// <summary>An order to capture into the transaction (none: the orders chosen are closed).</summary>
        public object CapturingOrderId { get; protected set; }
        public object[] MassOrderIds { get; protected set; }

        public override object[] SelectedIds
        {
            get { return base.SelectedIds; }
            set
            {
                base.SelectedIds = value;
                OrderView order = value.Length == 1 ? OrderServiceManager.MyInstance.GetOrder(null, (string)value[0]) : null;
                CapturingOrderId = order != null && order.State == "Pending" ? order.Id : null;
                MassOrderIds = CapturingOrderId == null ? value : null;
            }
        }
    }

    public class PendingOrderObjectPadWindowManager : ObjectPadWindowManager
    {
        public PendingOrderObjectPadWindowManager(LoginView login) : this(login, TimeSpan.FromDays(1)) { }

        /// <summary>The pending orders to produce within the deadline.</summary>
        public PendingOrderObjectPadWindowManager(LoginView login, TimeSpan deadline)
            : base("Pending orders", OrderServiceManager.MyInstance.GetOrders(login, "Pending").Where(o => o.ProductionDate <= DateTime.Now + deadline)) { }
    }

    public class ProducedOrderObjectPadWindowManager : ObjectPadWindowManager
    {
        public ProducedOrderObjectPadWindowManager(LoginView login) : base("Produced orders", OrderServiceManager.MyInstance.GetOrders(login, "Produced")) { }
    }

    public class LabelsOrderObjectPadWindowManager : ObjectPadWindowManager
    {
        public LabelsOrderObjectPadWindowManager(LoginView login) : base("Orders", OrderServiceManager.MyInstance.GetOrders(login, null)) { }
    }
}
