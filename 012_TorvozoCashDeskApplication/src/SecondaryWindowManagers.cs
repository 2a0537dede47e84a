using System;
using System.Drawing;
using System.Linq;
using System.Net.Mail;
using System.Windows.Forms;
using Torvozo.CashDeskServices;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using TorvoZo.Windows.Forms;
using LoginView = Torvozo.CashDeskServices.LoginView;

namespace Torvozo.CashDeskApplication
{
    /// <summary>A dialog of the cash desk: the application's title and icon, Cancel until it is confirmed.</summary>
    public class CashDeskDialogWindowManager : SecondaryWindowManager
    {
        public CashDeskDialogWindowManager(string header)
        {
            TitleText = ApplicationServiceManager.MyInstance.GetApplicationTitle();
            ControlHeader = header;
            DialogResult = DialogResult.Cancel;
        }
    }

    /// <summary>The application's name, version and copyright.</summary>
    public class AboutBoxManager : CashDeskDialogWindowManager
    {
        public AboutBoxManager() : base(ApplicationServiceManager.MyInstance.GetApplicationName())
        {
            DefinitionText = ApplicationServiceManager.MyInstance.GetApplicationVersion() + Environment.NewLine + ApplicationServiceManager.MyInstance.GetCopyrightText();
        }
    }

    /// <summary>A long information text shown whole.</summary>
    public class InformationDataWindowManager : CashDeskDialogWindowManager
    {
        public InformationDataWindowManager() : base(string.Empty)
        {
        }

        public string InformationText
        {
            set { DefinitionText = value; }
        }
    }

    /// <summary>The accounting date of the shift being closed: its accounting date, or today.</summary>
    public class AccountingDateSelectionWindowManager : CashDeskDialogWindowManager
    {
        public AccountingDateSelectionWindowManager(LoginView login, ShiftView shift, bool setMainWindowLayout) : base(string.Empty)
        {
            SelectedDateTime = shift != null && shift.AccountingDate != DateTime.MinValue ? shift.AccountingDate : DateTime.Today;
            DefinitionText = SelectedDateTime.ToShortDateString();
        }

        public DateTime SelectedDateTime { get; private set; }
    }

    /// <summary>The validity start of the operation: the one it has, or now.</summary>
    public class ValidityStartDateWindowManager : CashDeskDialogWindowManager
    {
        public ValidityStartDateWindowManager(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, bool timeOnly) : base(string.Empty)
        {
            SelectedDateTime = productOperation != null && productOperation.ValidityStartDate != DateTime.MinValue ? productOperation.ValidityStartDate : DateTime.Now;
        }

        public DateTimeTypeEnum DateTimeType { get; set; }
        public DateTime SelectedDateTime { get; private set; }
    }

    /// <summary>
    /// The additional data of operations: attributes to enter, then the operations are added to
    /// the transaction of the context (FinishProcess). The operations here ask for none, so no
    /// window is needed.
    /// </summary>
    public class AdditionalDataWindowManager : CashDeskDialogWindowManager, CashDeskPresentationLayer.IAdditionalDataWindowManager
    {
        private readonly Context _context;
        private readonly ProductOperationView[] _productOperations;
        private readonly AttributeTypeView[] _attributeTypes;

        public AdditionalDataWindowManager(Context context, AttributeTypeView[] attributeTypes, string caption, string header, Icon icon, string definitionText, bool flag) : base(header)
        {
            _context = context;
            _attributeTypes = attributeTypes;
            _productOperations = new ProductOperationView[0];
            TitleText = caption;
            TitleIcon = icon;
            DefinitionText = definitionText;
        }

        public AdditionalDataWindowManager(Context context, CurrentProductOperationPriceCalculator priceCalculator, bool discount) : this(context, new[] { context.ProductOperation }) { }

        public AdditionalDataWindowManager(Context context, ProductOperationView productOperation, bool flag, bool discount) : this(context, new[] { productOperation }) { }

        public AdditionalDataWindowManager(Context context, ProductOperationView[] productOperations, bool flag) : this(context, productOperations ?? new ProductOperationView[0]) { }

        private AdditionalDataWindowManager(Context context, ProductOperationView[] productOperations) : base(string.Empty)
        {
            _context = context;
            _productOperations = productOperations;
            _attributeTypes = new AttributeTypeView[0];
        }

        public bool CancelEnabled { get; set; }
        public bool ForceIssuing { get; set; }

        /// <summary>The values entered: the default value of each attribute.</summary>
        public AttributeView[] AttributeViewResult
        {
            get { return (_attributeTypes ?? new AttributeTypeView[0]).Select((t, i) => new AttributeView(t.Id, t.StringRepresentation, t.Id, t.DefaultValue, i)).ToArray(); }
        }

        public bool ShowTheWindow()
        {
            return _attributeTypes != null && _attributeTypes.Length > 0;
        }

        /// <summary>Adds the operations (not yet in a transaction) to the transaction; a refusal is shown.</summary>
        public bool FinishProcess(bool showWindow)
        {
            foreach (ProductOperationView productOperation in _productOperations.Where(o => o != null && string.IsNullOrEmpty(o.TransactionId)))
            {
                ValidationView validation = TransactionServiceManager.MyInstance.AddProductOperation(_context.Login, _context.Shift, _context.Transaction, productOperation);
                if (!validation.Value)
                {
                    OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(validation.Message, TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));
                    return false;
                }
            }
            return true;
        }
    }

    /// <summary>The payment of the transaction of the context: with a payment type given, the amount due is paid at once.</summary>
    internal class PaymentsWindowManager : CashDeskDialogWindowManager
    {
        private Context _context;
        private PaymentTypeView _paymentType;

        public PaymentsWindowManager() : base(string.Empty)
        {
        }

        public CashDeskWindowManager CashDeskWindowManager { get; set; }

        public void InitializePaymentManagerFromContext(Context context, PaymentTypeView paymentType)
        {
            _context = context;
            _paymentType = paymentType;
            TransactionView transaction = TransactionServiceManager.MyInstance.GetTransaction(context.Login, context.Transaction.Id);
            DefinitionText = CurrencyServiceManager.MyInstance.Format(transaction == null ? 0 : transaction.Amount, CurrencyServiceManager.MyInstance.GetMainCurrency(context.Login));
        }

        public bool ShowTheWindow()
        {
            return _paymentType == null;
        }
    }

    /// <summary>The addressee of an invoice: the attributes entered (none asked here).</summary>
    public class InvoiceAddresseeWindowManager : CashDeskDialogWindowManager
    {
        public InvoiceAddresseeWindowManager(LoginView login, ShiftView shift, TransactionView transaction, InvoiceReportView invoiceReport, string b2bCustomerId, bool flag) : base(invoiceReport == null ? string.Empty : invoiceReport.StringRepresentation)
        {
            Attributes = new AttributeView[0];
        }

        public AttributeView[] Attributes { get; private set; }
    }

    /// <summary>A new B2C customer registered quickly (none here: the customer and family stay unset).</summary>
    internal class FastB2CCustomersAdditionalDataWindowManager : CashDeskDialogWindowManager
    {
        public FastB2CCustomersAdditionalDataWindowManager(Torvozo.Services.LoginView login, CashDeskWindowManager cashDeskWindowManager) : base(string.Empty)
        {
        }

        public string SelectedB2CCustomerId { get; private set; }
        public string SelectedFamilyId { get; private set; }

        public bool ShowTheWindow()
        {
            return true;
        }
    }

    /// <summary>A cash movement: its kind, amount and comment.</summary>
    public class MoneyWindowManager : CashDeskDialogWindowManager
    {
        public MoneyWindowManager(Context context, MoneyActionEnum moneyAction) : base(moneyAction.ToString())
        {
        }

        public CashDeskPresentationLayer.MoneyMovementTypeEnum MoneyMovementType { get; set; }
        public decimal Amount { get; set; }
        public string Comment { get; set; }
    }

    internal class ShiftHistoryWindowManager : CashDeskDialogWindowManager
    {
        public ShiftHistoryWindowManager(Context context) : base(context.Shift == null ? string.Empty : context.Shift.StringRepresentation)
        {
        }

        public CashDeskWindowManager CashDeskWindowManager { get; set; }
    }

    public class PreferencePropertySheetWindowManager : CashDeskDialogWindowManager
    {
        public PreferencePropertySheetWindowManager(LoginView login) : base(login.StringRepresentation)
        {
        }
    }

    public class TraceWindowManager : CashDeskDialogWindowManager
    {
        public TraceWindowManager(LoginView login) : base(login.StringRepresentation)
        {
        }
    }

    /// <summary>The card at the desk: its operations to add to the sale (all of them).</summary>
    public class DataCarrierViewWindowManager : CashDeskDialogWindowManager
    {
        public DataCarrierViewWindowManager(Context context) : base(context.ProductOperation == null ? string.Empty : context.ProductOperation.DataCarrierId)
        {
            OperationsToAdd = DataCarrierServiceManager.MyInstance.GetProductOperationsFromDataCarrier(context.Login, context.Shift, context.Transaction, context.ProductOperation, context.ProductOperation == null ? null : new DataCarrierView(context.ProductOperation.DataCarrierId, context.ProductOperation.DataCarrierId));
        }

        public ProductOperationView[] OperationsToAdd { get; private set; }
    }

    /// <summary>The pad of the shift's transactions.</summary>
    internal class TransactionObjectPadWindowManager : ObjectPadWindowManager
    {
        public TransactionObjectPadWindowManager(Context context, CashDeskWindowManager cashDeskWindowManager)
            : base(ApplicationServiceManager.MyInstance.GetApplicationTitle(), TransactionServiceManager.MyInstance.GetTransactions(context.Login, context.Shift))
        {
        }

        public ProductOperationView[] CancelProductOperations { get; private set; }
    }

    /// <summary>The display of the recycling of cards.</summary>
    public class MediumTypeDisplay
    {
        private static readonly MediumTypeDisplay _myInstanceForRecycling = new MediumTypeDisplay();

        public static MediumTypeDisplay MyInstanceForRecycling
        {
            get { return _myInstanceForRecycling; }
        }

        public Icon Icon { get { return ApplicationServiceManager.MyInstance.GetApplicationIcon(); } }
        public Image Image { get { return ApplicationServiceManager.MyInstance.GetApplicationLogoSmall(); } }
        public string GlossaryDefinition { get { return "Cards to recycle"; } }
        public string PluralText { get { return "Cards"; } }
    }

    /// <summary>The card on the desk's reader.</summary>
    public static class DataCarrierHelperClass
    {
        public static DataCarrierView ReadDataCarrier(WindowManager owner, DataCarrierLoadingMediumEnum medium, Context context, out bool alreadyNotified)
        {
            alreadyNotified = false;
            return DataCarrierServiceManager.MyInstance.StartRecycleDataCarrier(context.Login, context.Shift, context.Transaction, context.ProductOperation, null);
        }
    }

    /// <summary>The message of a feedback mail.</summary>
    public class EMail
    {
        private readonly MailMessage _message = new MailMessage();

        public SmtpClient SmtpClient { get; set; }
        public bool AddressFromEnabled { get; set; }
        public bool AddressesToEnabled { get; set; }
        public bool AddressesCCVisible { get; set; }
        public bool AddressesBCCVisible { get; set; }
        public bool AttachmentsVisible { get; set; }

        /// <summary>The sender; a malformed address throws FormatException.</summary>
        public string AddressFrom
        {
            set { _message.From = new MailAddress(value); }
        }

        public void AddAddressTo(string address)
        {
            _message.To.Add(new MailAddress(address));
        }

        public string Subject
        {
            set { _message.Subject = value; }
        }
    }

    public class EMailWindowManager : CashDeskDialogWindowManager
    {
        public EMailWindowManager() : base(string.Empty)
        {
            EMail = new EMail();
        }

        public EMail EMail { get; private set; }
    }

    /// <summary>A configuration dialog; the parameterless one is the window of the choice of the level.</summary>
    public class ConfigurationWindowManager : CashDeskDialogWindowManager
    {
        public ConfigurationWindowManager(string header) : base(header)
        {
        }
    }

    public class DeviceConfigurationWindowManager : ConfigurationWindowManager
    {
        public DeviceConfigurationWindowManager(DeviceConfigurationView configuration, string header) : base(header)
        {
            CommunicationChannel = configuration == null ? null : configuration.CommunicationChannel;
            DeviceId = configuration == null ? null : configuration.DeviceId;
        }

        public object CommunicationChannel { get; set; }
        public string DeviceId { get; set; }
    }

    public class FiscalDeviceConfigurationWindowManager : DeviceConfigurationWindowManager
    {
        public FiscalDeviceConfigurationWindowManager() : base(null, string.Empty) { }
        public FiscalDeviceConfigurationWindowManager(FiscalDeviceConfigurationView configuration, LoginView login, string header) : base(configuration, header) { }
    }

    public class PaymentTerminalConfigurationWindowManager : DeviceConfigurationWindowManager
    {
        public PaymentTerminalConfigurationWindowManager() : base(null, string.Empty) { }
        public PaymentTerminalConfigurationWindowManager(PaymentTerminalConfigurationView configuration, string header) : base(configuration, header) { }
    }

    public class CustomerDisplayConfigurationWindowManager : DeviceConfigurationWindowManager
    {
        public CustomerDisplayConfigurationWindowManager() : base(null, string.Empty) { }
        public CustomerDisplayConfigurationWindowManager(CustomerDisplayConfigurationView configuration, string header) : base(configuration, header) { }
    }

    public class ReceiptConfigurationWindowManager : ConfigurationWindowManager
    {
        private readonly ReceiptConfigurationView _configuration;

        public ReceiptConfigurationWindowManager() : base(string.Empty) { }

        public ReceiptConfigurationWindowManager(ReceiptConfigurationView configuration, string header) : base(header)
        {
            _configuration = configuration;
            Comment = configuration == null ? null : configuration.Comment;
        }

        public string Comment { get; set; }
        public object GetAutomaticConfigurations() { return _configuration == null ? null : _configuration.AutomaticReceipts; }
        public object GetOnDemandConfigurations() { return _configuration == null ? null : _configuration.OnDemandReceipts; }
    }

    public class EMailConfigurationWindowManager : ConfigurationWindowManager
    {
        public EMailConfigurationWindowManager() : base(string.Empty) { }

        public EMailConfigurationWindowManager(EMailConfigurationView configuration, string header) : base(header)
        {
            if (configuration == null)
                return;
            ShipperAddress = configuration.ShipperAddress;
            SMTPServerAddress = configuration.SMTPServerAddress;
            SMTPPortNumber = configuration.SMTPPortNumber;
            Login = configuration.Login;
            Password = configuration.Password;
            UseSSLEncryption = configuration.UseSSLEncryption;
            FeedbackEMailAddress = configuration.FeedbackEMailAddress;
        }

        public string ShipperAddress { get; set; }
        public string SMTPServerAddress { get; set; }
        public int SMTPPortNumber { get; set; }
        public string Login { get; set; }
        public string Password { get; set; }
        public bool UseSSLEncryption { get; set; }
        public string FeedbackEMailAddress { get; set; }
    }

    public class PreferencesWindowManager : ConfigurationWindowManager
    {
        public PreferencesWindowManager(PreferencesView preferences) : base(string.Empty)
        {
            if (preferences == null)
                return;
            CheckOnLineStatusInMinutes = preferences.CheckOnLineStatusInMinutes;
            DeadlineBeforeProductionInMinutes = preferences.DeadlineBeforeProductionInMinutes;
            IsDynamicPricing = preferences.IsDynamicPricing;
        }

        public int CheckOnLineStatusInMinutes { get; set; }
        public int DeadlineBeforeProductionInMinutes { get; set; }
        public bool IsDynamicPricing { get; set; }
    }

    public class TraceConfigurationWindowManager : ConfigurationWindowManager
    {
        public TraceConfigurationWindowManager(TraceConfigurationView configuration) : base(string.Empty)
        {
            TraceLevel = configuration == null ? null : configuration.TraceLevel;
        }

        public object TraceLevel { get; set; }
    }
}
