/*
 * Secondary dialogs of the cash desk, all built on CashDeskDialogWindowManager, which sets the
 * application title, a header and a Cancel result. Most are property holders that the window binds
 * to. Some act through services: AdditionalDataWindowManager checks text lengths and adds
 * operations to the transaction, and InvoiceAddresseeWindowManager validates each attribute.
 * PaymentsWindowManager opens a persistence scope on the transaction, records payments, and on
 * dispose ends the scope, passing whether the dialog ended OK. EMailWindowManager sends a mail
 * through SmtpClient. The configuration dialogs copy fields from a configuration view, and of them
 * only DeviceConfigurationWindowManager writes its fields back.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net.Mail;
using System.Windows.Forms;
using Torvozo.CashDeskServices;
using Torvozo.Helpers;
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
            // The header is whatever the derived dialog passes; several pass an empty string and
            // set ControlHeader later.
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
            // Write-only: the text goes straight into DefinitionText, where the window shows it.
            set { DefinitionText = value; }
        }
    }

    /// <summary>The accounting date of the shift being closed, chosen from its accounting date (or today).</summary>
    public class AccountingDateSelectionWindowManager : CashDeskDialogWindowManager
    {
        /// <summary>
        /// The shift's text becomes the header; without a shift the header is empty.
        /// </summary>
        public AccountingDateSelectionWindowManager(LoginView login, ShiftView shift, bool setMainWindowLayout) : base(shift == null ? string.Empty : shift.StringRepresentation)
        {
            // Uses the shift's accounting date when it is set. DateTime.MinValue, or no shift at
            // all, falls back to today at midnight.
            SelectedDateTime = shift != null && shift.AccountingDate != DateTime.MinValue ? shift.AccountingDate : DateTime.Today;
        }

        [DisplayName("Accounting date")]
        public DateTime SelectedDateTime { get; set; }
    }

    /// <summary>
    /// The validity start of the operation, a date or a time of day within the server's filter;
    /// the one it has, or now, to start with.
    /// </summary>
    public class ValidityStartDateWindowManager : CashDeskDialogWindowManager, CashDeskPresentationLayer.IDateTimeWindowManager
    {
        private readonly bool _timeOnly;

        public ValidityStartDateWindowManager(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, bool timeOnly) : base(productOperation == null ? string.Empty : productOperation.PrimaryShortStringRepresentation)
        {
            _timeOnly = timeOnly;
            // The service supplies either a time-of-day filter or a date filter, depending on
            // timeOnly.
            DateAttributeTypeView filter = timeOnly ? ProductOperationServiceManager.MyInstance.GetValidityStartTimeFilter(login, shift, transaction, productOperation) : ProductOperationServiceManager.MyInstance.GetValidityStartDateFilter(login, shift, transaction, productOperation);
            // Without a filter from the service, the whole range a DateTimePicker accepts is
            // allowed.
            MinValue = filter == null ? DateTimePicker.MinimumDateTime : filter.MinValue;
            MaxValue = filter == null ? DateTimePicker.MaximumDateTime : filter.MaxValue;
            // Without a stored start, this is today plus the whole minutes elapsed, i.e. now
            // truncated to the minute: at 14:37:52 it gives 14:37:00.
            SelectedDateTime = productOperation != null && productOperation.ValidityStartDate != DateTime.MinValue ? productOperation.ValidityStartDate : DateTime.Today.AddMinutes((int)DateTime.Now.TimeOfDay.TotalMinutes);
        }

        public DateTimeTypeEnum DateTimeType { get; set; }
        /// <summary>
        /// True when the constructor asked for the time only or when DateTimeType was later set to
        /// TimeOnly.
        /// </summary>
        public bool TimeOnly { get { return _timeOnly || DateTimeType == DateTimeTypeEnum.TimeOnly; } }
        public DateTime MinValue { get; private set; }
        public DateTime MaxValue { get; private set; }
        public DateTime SelectedDateTime { get; set; }
    }

    /// <summary>
    /// The additional data of operations: attributes to enter, then the operations are added to
    /// the transaction of the context (FinishProcess). The operations here ask for none, so no
    /// window is needed; attributes asked (a text) are entered in the window.
    /// </summary>
    public class AdditionalDataWindowManager : CashDeskDialogWindowManager, CashDeskPresentationLayer.IAdditionalDataWindowManager
    {
        private readonly Context _context;
        private readonly ProductOperationView[] _productOperations;
        private readonly AttributeTypeView[] _attributeTypes;

        /// <summary>
        /// Attribute mode: the prompts come from the attribute types and no operation is added;
        /// flag is not read.
        /// </summary>
        public AdditionalDataWindowManager(Context context, AttributeTypeView[] attributeTypes, string caption, string header, Icon icon, string definitionText, bool flag) : base(header)
        {
            _context = context;
            // A null list becomes empty, so Prompts, Values and FinishProcess see zero attributes.
            _attributeTypes = attributeTypes ?? new AttributeTypeView[0];
            _productOperations = new ProductOperationView[0];
            // Each value starts as its type's default as text; Convert.ToString turns a null
            // default into an empty string.
            Values = _attributeTypes.Select(t => Convert.ToString(t.DefaultValue)).ToArray();
            CancelEnabled = true;
            TitleText = caption;
            TitleIcon = icon;
            DefinitionText = definitionText;
        }

        /// <summary>
        /// The operation-mode constructors all lead into the private one below: no attributes, only
        /// the operations to add.
        /// </summary>
        public AdditionalDataWindowManager(Context context, CurrentProductOperationPriceCalculator priceCalculator, bool discount) : this(context, new[] { context.ProductOperation }) { }

        public AdditionalDataWindowManager(Context context, ProductOperationView productOperation, bool flag, bool discount) : this(context, new[] { productOperation }) { }

        public AdditionalDataWindowManager(Context context, ProductOperationView[] productOperations, bool flag) : this(context, productOperations ?? new ProductOperationView[0]) { }

        /// <summary>
        /// Values stays null here. With no attribute types, neither the loop in FinishProcess nor
        /// AttributeViewResult ever indexes it.
        /// </summary>
        private AdditionalDataWindowManager(Context context, ProductOperationView[] productOperations) : base(string.Empty)
        {
            _context = context;
            _productOperations = productOperations;
            _attributeTypes = new AttributeTypeView[0];
        }

        public bool CancelEnabled { get; set; }
        public bool ForceIssuing { get; set; }
        public string[] Prompts { get { return _attributeTypes.Select(t => t.StringRepresentation).ToArray(); } }
        public string[] Values { get; set; }

        /// <summary>The values entered, an attribute each.</summary>
        public AttributeView[] AttributeViewResult
        {
            // Pairs each attribute type with the value at the same index, so Values must be at
            // least as long as the attribute list; the type Id is passed in two positions.
            get { return _attributeTypes.Select((t, i) => new AttributeView(t.Id, t.StringRepresentation, t.Id, Values[i], i)).ToArray(); }
        }

        public bool ShowTheWindow()
        {
            // The window is needed only when there are attributes to enter, so operation mode
            // never shows it.
            return _attributeTypes != null && _attributeTypes.Length > 0;
        }

        /// <summary>
        /// Checks the texts entered against their lengths, then adds the operations (not yet in a
        /// transaction) to the transaction; a refusal is shown.
        /// </summary>
        public bool FinishProcess(bool showWindow)
        {
            for (int i = 0; i < _attributeTypes.Length; i++)
            {
                StringAttributeTypeView text = _attributeTypes[i] as StringAttributeTypeView;
                // A text attribute is refused when it is shorter than MinLength, a null value
                // counting as empty, or, when MaxLength is positive, longer than MaxLength. With
                // min 2 and max 10, "A" fails and "AB" passes; a MaxLength of 0 means no upper
                // limit.
                if (text != null && ((Values[i] ?? string.Empty).Length < text.MinLength || (text.MaxLength > 0 && Values[i].Length > text.MaxLength)))
                {
                    // The message shows the attribute name and the allowed range as "min - max".
                    OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(text.StringRepresentation + ": " + text.MinLength + " - " + text.MaxLength, TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));
                    return false;
                }
            }
            // Only operations without a TransactionId are added, so those already in a transaction
            // are skipped. The first refusal stops the loop, and the operations added before it
            // stay added.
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

    /// <summary>
    /// The payment of the transaction of the context: the mandatory payments first; with a payment
    /// type given, the amount due is paid at once, else in the window, payment by payment. What is
    /// paid is kept once the transaction is paid (OK), else undone.
    /// </summary>
    internal class PaymentsWindowManager : CashDeskDialogWindowManager, CashDeskPresentationLayer.IPaymentsWindowManager
    {
        private Context _context;
        private PaymentTypeView _paymentType;
        private OneToOneRelationStruct _choice;
        private decimal _amount;

        public PaymentsWindowManager() : base(string.Empty)
        {
        }

        public CashDeskWindowManager CashDeskWindowManager { get; set; }
        public OneToOneRelationStruct[] PaymentTypes { get; private set; }
        public OneToOneRelationStruct PaymentType { get { return _choice; } set { Set(ref _choice, value, "PaymentType"); } }
        public decimal Amount { get { return _amount; } set { Set(ref _amount, value, "Amount"); } }

        private decimal Due
        {
            // Recomputed from the server on each read: the transaction amount minus the sum of the
            // payments in main currency. 50.00 with payments of 20.00 and 10.00 gives 20.00.
            get { return TransactionServiceManager.MyInstance.GetTransaction(_context.Login, _context.Transaction.Id).Amount - TransactionServiceManager.MyInstance.GetPaymentOperations(_context.Login, _context.Shift, _context.Transaction).Sum(p => p.AmountInMainCurrency); }
        }

        public string AmountDue
        {
            get { return CurrencyServiceManager.MyInstance.Format(Due, CurrencyServiceManager.MyInstance.GetMainCurrency(_context.Login)); }
        }

        public string[] Payments
        {
            // Each line shows a payment's text and its main-currency amount, separated by four
            // spaces.
            get { return TransactionServiceManager.MyInstance.GetPaymentOperations(_context.Login, _context.Shift, _context.Transaction).Select(p => p.StringRepresentation + "    " + CurrencyServiceManager.MyInstance.Format(p.AmountInMainCurrency, CurrencyServiceManager.MyInstance.GetMainCurrency(_context.Login))).ToArray(); }
        }

        public void InitializePaymentManagerFromContext(Context context, PaymentTypeView paymentType)
        {
            _context = context;
            _paymentType = paymentType;
            // Must run before any other member, since Due, Payments and AmountDue all read
            // _context.
            ControlHeader = context.Transaction.StringRepresentation;
            // Opens the persistence scope that Dispose ends, passing whether the dialog ended OK.
            TransactionServiceManager.MyInstance.BeginPersistence(context.Login, context.Shift, context.Transaction);
            PaymentTypes = PaymentOperationServiceManager.MyInstance.GetPaymentTypes(context.Login, context.Shift, context.Transaction).Select(t => new OneToOneRelationStruct(t.Id, t.StringRepresentation)).ToArray();
            // The first payment type offered is preselected; with none offered, this is the
            // default value.
            PaymentType = PaymentTypes.FirstOrDefault();
            // Mandatory payments are applied before Amount is read from Due, so the proposed
            // amount already excludes them. A null list from the service counts as none.
            foreach (PaymentOperationView mandatory in PaymentOperationServiceManager.MyInstance.GetMandatoryPaymentOperations(context.Login, context.Shift, context.Transaction) ?? new PaymentOperationView[0])
                Pay(mandatory);
            Amount = Due;
            // With a payment type passed in, the dialog finishes without being shown. It is OK
            // when mandatory payments already covered everything, otherwise only when paying the
            // whole remainder in that type succeeds. Due == 0 with no payment at all does not
            // count, so that case still attempts the payment.
            if (paymentType != null && ((Due == 0 && Payments.Length > 0) || Pay(new PaymentOperationView { PaymentTypeId = paymentType.Id, AmountInMainCurrency = Due })))
                DialogResult = DialogResult.OK;
        }

        private bool Pay(PaymentOperationView payment)
        {
            // A refusal shows the service's message. An accepted payment with a non-zero
            // AmountDifferenceInMainCurrency shows that difference as information.
            ValidationView validation = PaymentOperationServiceManager.MyInstance.AddPaymentOperation(_context.Login, _context.Shift, _context.Transaction, payment);
            if (!validation.Value)
                OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(validation.Message, TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));
            else if (payment.AmountDifferenceInMainCurrency != 0)
                OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(payment.StringRepresentation + ": " + CurrencyServiceManager.MyInstance.Format(payment.AmountDifferenceInMainCurrency, CurrencyServiceManager.MyInstance.GetMainCurrency(_context.Login)), TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Information));
            return validation.Value;
        }

        /// <summary>Pays the amount in the payment type chosen; true once all is paid.</summary>
        public bool AddPayment()
        {
            // Pays the current Amount in the chosen type. After a success, the payment list and
            // the amount due are refreshed and Amount is reset to the new remainder.
            if (Pay(new PaymentOperationView { PaymentTypeId = (string)PaymentType.RelatedObject, AmountInMainCurrency = Amount }))
            {
                OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs("Payments"));
                OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs("AmountDue"));
                Amount = Due;
            }
            // Checked even after a refusal, so a refused payment returns false unless nothing was
            // due.
            return Due == 0;
        }

        public bool ShowTheWindow()
        {
            // Shown only when no payment type was given and initialization did not already end
            // with OK.
            return _paymentType == null && DialogResult != DialogResult.OK;
        }

        protected override void Dispose(bool disposing)
        {
            // Skipped when initialization never ran, because no scope was opened. Also skipped
            // when the object is already disposed, so the scope is ended at most once from here.
            if (_context != null && !Disposed)
                TransactionServiceManager.MyInstance.EndPersistence(DialogResult == DialogResult.OK);
            base.Dispose(disposing);
        }
    }

    /// <summary>The addressee of an invoice: the attributes the invoice asks, entered.</summary>
    public class InvoiceAddresseeWindowManager : CashDeskDialogWindowManager, CashDeskPresentationLayer.IAdditionalDataWindowManager
    {
        private readonly LoginView _login;
        private readonly ShiftView _shift;
        private readonly TransactionView _transaction;
        private readonly AttributeTypeView[] _attributeTypes;

        public InvoiceAddresseeWindowManager(LoginView login, ShiftView shift, TransactionView transaction, InvoiceReportView invoiceReport, string b2bCustomerId, bool flag) : base(invoiceReport == null ? string.Empty : invoiceReport.StringRepresentation)
        {
            _login = login;
            _shift = shift;
            _transaction = transaction;
            // The attribute types come from the invoice report, and each value starts as its
            // default as text.
            _attributeTypes = TransactionServiceManager.MyInstance.GetInvoiceAttributeTypes(login, shift, transaction, invoiceReport);
            Values = _attributeTypes.Select(t => Convert.ToString(t.DefaultValue)).ToArray();
            Attributes = new AttributeView[0];
        }

        public AttributeView[] Attributes { get; private set; }
        public string[] Prompts { get { return _attributeTypes.Select(t => t.StringRepresentation).ToArray(); } }
        public string[] Values { get; set; }
        public bool CancelEnabled { get { return true; } }

        /// <summary>Each attribute must have its value; the first refused is shown.</summary>
        public bool FinishProcess(bool showWindow)
        {
            // All attributes are built first and then validated one by one. Attributes is replaced
            // only when every one passes, so a refusal keeps the previous result.
            AttributeView[] attributes = _attributeTypes.Select((t, i) => new AttributeView(t.Id, t.StringRepresentation, t.Id, Values[i], i)).ToArray();
            foreach (AttributeView attribute in attributes)
            {
                ValidationView validation = TransactionAdditionalDataServiceManager.MyInstance.ValidateTransactionAttribute(_login, _shift, _transaction, attribute);
                if (!validation.Value)
                {
                    // The message names the refused attribute before the service's reason.
                    OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(attribute.StringRepresentation + ": " + validation.Message, TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));
                    return false;
                }
            }
            Attributes = attributes;
            return true;
        }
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

    /// <summary>A cash movement: its kind (first the one of the action: a take is a deposit or the opening float, an unload money paid out or the closing float), amount and comment.</summary>
    public class MoneyWindowManager : CashDeskDialogWindowManager
    {
        public MoneyWindowManager(Context context, MoneyActionEnum moneyAction) : base(moneyAction.ToString())
        {
            // Maps the action to an initial movement type; other actions keep the enum's default
            // value.
            if (moneyAction == MoneyActionEnum.TakeWithInitialStorage)
                MoneyMovementType = CashDeskPresentationLayer.MoneyMovementTypeEnum.OpeningFloat;
            else if (moneyAction == MoneyActionEnum.Unload)
                MoneyMovementType = CashDeskPresentationLayer.MoneyMovementTypeEnum.Paid;
            else if (moneyAction == MoneyActionEnum.UnloadWithCountedQuantities || moneyAction == MoneyActionEnum.UnloadWithVoidStorage)
                MoneyMovementType = CashDeskPresentationLayer.MoneyMovementTypeEnum.ClosingFloat;
        }

        [DisplayName("Movement")]
        public CashDeskPresentationLayer.MoneyMovementTypeEnum MoneyMovementType { get; set; }

        [DisplayName("Amount")]
        public decimal Amount { get; set; }

        [DisplayName("Comment")]
        public string Comment { get; set; }
    }

    /// <summary>The transactions of the shift with their amounts; the one chosen is shown in detail by the cash desk window.</summary>
    internal class ShiftHistoryWindowManager : CashDeskDialogWindowManager, IListWindowManager
    {
        private object _selectedObject;

        public ShiftHistoryWindowManager(Context context) : base(context.Shift == null ? string.Empty : context.Shift.StringRepresentation)
        {
            CurrencyView currency = CurrencyServiceManager.MyInstance.GetMainCurrency(context.Login);
            // Each item keeps the transaction Id, which SelectedObject later hands to the cash
            // desk window, and shows the transaction's text and formatted amount.
            Objects = TransactionServiceManager.MyInstance.GetTransactions(context.Login, context.Shift)
                .Select(t => new ListItem(t.Id, t.StringRepresentation + "    " + CurrencyServiceManager.MyInstance.Format(t.Amount, currency))).ToArray();
        }

        public CashDeskWindowManager CashDeskWindowManager { get; set; }
        public object[] Objects { get; private set; }

        public object SelectedObject
        {
            get { return _selectedObject; }
            // Selecting an item opens its details in the cash desk window right away. A null
            // selection, or no window set, only stores the value. The value must be a ListItem.
            set
            {
                _selectedObject = value;
                if (value != null && CashDeskWindowManager != null)
                    CashDeskWindowManager.ShowTransactionDetails(((ListItem)value).Id);
            }
        }
    }

    public class PreferencePropertySheetWindowManager : CashDeskDialogWindowManager
    {
        public PreferencePropertySheetWindowManager(LoginView login) : base(login.StringRepresentation)
        {
        }
    }

    /// <summary>The trace of the cash desk: its lines, the latest first.</summary>
    public class TraceWindowManager : CashDeskDialogWindowManager, IListWindowManager
    {
        public TraceWindowManager(LoginView login) : base(TraceHelper.TraceFileName)
        {
            // Reads the whole trace file and reverses its lines, so the last written comes first;
            // a missing file gives an empty list.
            Objects = File.Exists(TraceHelper.TraceFileName) ? File.ReadAllLines(TraceHelper.TraceFileName).Reverse().Cast<object>().ToArray() : new object[0];
        }

        public object[] Objects { get; private set; }
        public object SelectedObject { get; set; }
    }

    /// <summary>The card on the desk's reader: the products it holds; the one chosen is added to the sale.</summary>
    public class DataCarrierViewWindowManager : CashDeskDialogWindowManager, IListWindowManager
    {
        public DataCarrierViewWindowManager(Context context) : base(string.Empty)
        {
            bool alreadyNotified;
            // The card is read before the header and list are filled; a missing card leaves the
            // header empty.
            DataCarrierView dataCarrier = DataCarrierHelperClass.ReadDataCarrier(this, DataCarrierLoadingMediumEnum.Desk, context, out alreadyNotified);
            ControlHeader = dataCarrier == null ? string.Empty : dataCarrier.StringRepresentation;
            // The card, null or not, is passed to the service, which returns the product
            // operations to list.
            Objects = DataCarrierServiceManager.MyInstance.GetProductOperationsFromDataCarrier(context.Login, context.Shift, context.Transaction, context.ProductOperation, dataCarrier);
        }

        public object[] Objects { get; private set; }
        public object SelectedObject { get; set; }

        public ProductOperationView[] OperationsToAdd
        {
            // Zero or one operation: the selected object cast to a ProductOperationView.
            get { return SelectedObject == null ? new ProductOperationView[0] : new[] { (ProductOperationView)SelectedObject }; }
        }
    }

    /// <summary>The pad of the shift's ended transactions: the one chosen is cancelled into the current transaction.</summary>
    internal class TransactionObjectPadWindowManager : ObjectPadWindowManager
    {
        private readonly Context _context;
        private readonly CashDeskWindowManager _cashDeskWindowManager;

        public TransactionObjectPadWindowManager(Context context, CashDeskWindowManager cashDeskWindowManager)
            : base(ApplicationServiceManager.MyInstance.GetApplicationTitle(), TransactionServiceManager.MyInstance.GetTransactions(context.Login, context.Shift).Where(t => t.Closed)
                .Select(t => new TransactionView { Id = t.Id, StringRepresentation = t.StringRepresentation + "  " + CurrencyServiceManager.MyInstance.Format(t.Amount, CurrencyServiceManager.MyInstance.GetMainCurrency(context.Login)) }))
        {
            _context = context;
            _cashDeskWindowManager = cashDeskWindowManager;
        }

        public ProductOperationView[] CancelProductOperations { get; private set; }

        public override object[] SelectedIds
        {
            get { return base.SelectedIds; }
            set
            {
                // Choosing a transaction cancels it through the cash desk window at once. The
                // setter reads only the first Id, so the value must hold at least one.
                base.SelectedIds = value;
                bool cancelled;
                _cashDeskWindowManager.CancelTransactionView(TransactionServiceManager.MyInstance.GetTransaction(_context.Login, (string)value[0]), true, out cancelled);
                // Null when the cancel reports cancelled; otherwise the operations of the current
                // transaction.
                CancelProductOperations = cancelled ? null : TransactionServiceManager.MyInstance.GetProductOperations(_context.Login, _context.Shift, _context.Transaction);
            }
        }
    }

    /// <summary>The display of the recycling of cards.</summary>
    public class MediumTypeDisplay
    {
        /// <summary>
        /// One shared instance for recycling; its Icon and Image properties ask the application
        /// service again on every read.
        /// </summary>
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
            // Always reports not notified and returns whatever the service reads from the reader.
            alreadyNotified = false;
            return DataCarrierServiceManager.MyInstance.ReadDataCarrier();
        }
    }

    /// <summary>The message of a feedback mail and the server that sends it.</summary>
    public class EMail
    {
        /// <summary>
        /// Created once per EMail and reused; Confirm edits its sender and recipients before each
        /// send.
        /// </summary>
        private readonly MailMessage _message = new MailMessage();

        public EMail()
        {
            // A default SmtpClient reads its settings from the application configuration's mail
            // settings, if any, unless a caller replaces the property.
            SmtpClient = new SmtpClient();
        }

        public MailMessage Message
        {
            get { return _message; }
        }

        public SmtpClient SmtpClient { get; set; }
        public bool AddressFromEnabled { get; set; }
        public bool AddressesToEnabled { get; set; }
        public bool AddressesCCVisible { get; set; }
        public bool AddressesBCCVisible { get; set; }
        public bool AttachmentsVisible { get; set; }

        /// <summary>The sender; a malformed address throws FormatException.</summary>
        public string AddressFrom
        {
            // MailAddress throws FormatException for a malformed address and an ArgumentException
            // for a null or empty one.
            set { _message.From = new MailAddress(value); }
        }

        public void AddAddressTo(string address)
        {
            // Adds to the recipients without removing those already there.
            _message.To.Add(new MailAddress(address));
        }

        public string Subject
        {
            set { _message.Subject = value; }
        }
    }

    /// <summary>A feedback mail: sender and recipient (editable when the configuration does not give them), subject and text; OK sends it.</summary>
    public class EMailWindowManager : CashDeskDialogWindowManager
    {
        private string _addressFrom;
        private string _addressTo;

        public EMailWindowManager() : base(string.Empty)
        {
            EMail = new EMail();
        }

        public EMail EMail { get; private set; }

        [DisplayName("From")]
        public string AddressFrom
        {
            // Until the user types a value, shows the sender already on the message, or an empty
            // string.
            get { return _addressFrom ?? (EMail.Message.From == null ? string.Empty : EMail.Message.From.Address); }
            set { _addressFrom = value; }
        }

        public bool AddressFromEnabled
        {
            get { return EMail.AddressFromEnabled; }
        }

        [DisplayName("To")]
        public string AddressTo
        {
            // Until edited, shows the message's current recipients as MailAddressCollection
            // renders them, separated by commas.
            get { return _addressTo ?? EMail.Message.To.ToString(); }
            set { _addressTo = value; }
        }

        public bool AddressToEnabled
        {
            get { return EMail.AddressesToEnabled; }
        }

        [DisplayName("Subject")]
        public string Subject
        {
            // Subject and body are read from and written to the message directly, with no copy
            // held by the dialog.
            get { return EMail.Message.Subject; }
            set { EMail.Subject = value; }
        }

        [DisplayName("Message"), DataType(DataType.MultilineText)]
        public string Body
        {
            get { return EMail.Message.Body; }
            set { EMail.Message.Body = value; }
        }

        public override bool Confirm()
        {
            try
            {
                // Edited fields are copied into the message only when enabled; otherwise the
                // preset sender and recipients are sent unchanged.
                if (AddressFromEnabled)
                    EMail.AddressFrom = AddressFrom;
                if (AddressToEnabled)
                {
                    // Recipients are cleared first, so the typed text replaces the preset ones
                    // instead of adding to them; the text is parsed as a single address.
                    EMail.Message.To.Clear();
                    EMail.AddAddressTo(AddressTo);
                }
                EMail.SmtpClient.Send(EMail.Message);
                return true;
            }
            catch (Exception exception)
            {
                // Only address, SMTP, argument and invalid-state errors become a message box and
                // keep the dialog open by returning false; any other exception propagates.
                // SmtpClient throws InvalidOperationException when, for example, no host is set.
                if (!(exception is FormatException || exception is SmtpException || exception is ArgumentException || exception is InvalidOperationException))
                    throw;
                OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(exception.Message, TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));
                return false;
            }
        }
    }

    /// <summary>A configuration dialog; the parameterless one is the window of the choice of the level.</summary>
    public class ConfigurationWindowManager : CashDeskDialogWindowManager
    {
        public ConfigurationWindowManager(string header) : base(header)
        {
        }
    }

    /// <summary>The configuration of a device: its channel ("host:port" or a device path) and id, written into the configuration on OK.</summary>
    public class DeviceConfigurationWindowManager : ConfigurationWindowManager
    {
        private readonly DeviceConfigurationView _configuration;

        public DeviceConfigurationWindowManager(DeviceConfigurationView configuration, string header) : base(header)
        {
            _configuration = configuration;
            // Convert.ToString turns a null channel into an empty string; without a configuration,
            // both fields stay null.
            CommunicationChannel = configuration == null ? null : Convert.ToString(configuration.CommunicationChannel);
            DeviceId = configuration == null ? null : configuration.DeviceId;
        }

        [DisplayName("Communication channel")]
        public string CommunicationChannel { get; set; }

        [DisplayName("Device")]
        public string DeviceId { get; set; }

        public override bool Confirm()
        {
            // Without a configuration the edits go nowhere, but confirming still succeeds.
            if (_configuration != null)
            {
                _configuration.CommunicationChannel = CommunicationChannel;
                _configuration.DeviceId = DeviceId;
            }
            return true;
        }
    }

    public class FiscalDeviceConfigurationWindowManager : DeviceConfigurationWindowManager
    {
        /// <summary>
        /// The parameterless constructors of these device dialogs build an editor without a
        /// configuration, which confirms without writing anything.
        /// </summary>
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
            // Only the comment is copied into the dialog; both receipt lists stay on the
            // configuration.
            Comment = configuration == null ? null : configuration.Comment;
        }

        [DisplayName("Comment")]
        public string Comment { get; set; }

        /// <summary>
        /// Both lists are handed out as stored on the configuration, or null without one.
        /// </summary>
        public object GetAutomaticConfigurations() { return _configuration == null ? null : _configuration.AutomaticReceipts; }
        public object GetOnDemandConfigurations() { return _configuration == null ? null : _configuration.OnDemandReceipts; }
    }

    public class EMailConfigurationWindowManager : ConfigurationWindowManager
    {
        public EMailConfigurationWindowManager() : base(string.Empty) { }

        public EMailConfigurationWindowManager(EMailConfigurationView configuration, string header) : base(header)
        {
            // Without a configuration, every field keeps its default: null texts, port 0 and SSL
            // off.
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

        [DisplayName("Sender address")]
        public string ShipperAddress { get; set; }

        [DisplayName("Mail server")]
        public string SMTPServerAddress { get; set; }

        [DisplayName("Port (0: default)")]
        public int SMTPPortNumber { get; set; }

        [DisplayName("Login")]
        public string Login { get; set; }

        [DisplayName("Password"), PasswordPropertyText(true)]
        public string Password { get; set; }

        [DisplayName("SSL encryption")]
        public bool UseSSLEncryption { get; set; }

        [DisplayName("Feedback address")]
        public string FeedbackEMailAddress { get; set; }
    }

    public class PreferencesWindowManager : ConfigurationWindowManager
    {
        public PreferencesWindowManager(PreferencesView preferences) : base(string.Empty)
        {
            if (preferences == null)
                return;
            // Without preferences, both minute values stay 0 and dynamic pricing stays off.
            CheckOnLineStatusInMinutes = preferences.CheckOnLineStatusInMinutes;
            DeadlineBeforeProductionInMinutes = preferences.DeadlineBeforeProductionInMinutes;
            IsDynamicPricing = preferences.IsDynamicPricing;
        }

        [DisplayName("Server check (minutes)")]
        public int CheckOnLineStatusInMinutes { get; set; }

        [DisplayName("Deadline before production (minutes)")]
        public int DeadlineBeforeProductionInMinutes { get; set; }

        [DisplayName("Dynamic pricing")]
        public bool IsDynamicPricing { get; set; }
    }

    /// <summary>The trace level: exceptions only, or the calls of the methods too (from the next start).</summary>
    public class TraceConfigurationWindowManager : ConfigurationWindowManager
    {
        public enum TraceLevelEnum { Exceptions, MethodCalls }

        public TraceConfigurationWindowManager(TraceConfigurationView configuration) : base(string.Empty)
        {
            // Compared by name: only a stored level whose text equals "MethodCalls" selects method
            // calls. Any other value, or no configuration, means exceptions only.
            Level = configuration != null && Convert.ToString(configuration.TraceLevel) == TraceLevelEnum.MethodCalls.ToString() ? TraceLevelEnum.MethodCalls : TraceLevelEnum.Exceptions;
        }

        [DisplayName("Trace level")]
        public TraceLevelEnum Level { get; set; }

        public object TraceLevel
        {
            // Returned as the enum's name, the same form the constructor compares against.
            get { return Level.ToString(); }
        }
    }
}
