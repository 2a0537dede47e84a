// Stand-in for the cash desk back end: transactions of a shift, their product operations (sale or
// refund lines), payment operations, attributes and invoices; orders and order payments. All of
// it is kept in memory.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using CrystalDecisions.CrystalReports.Engine;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    internal static class Transactions
    {
        internal static XElement[] Lines(string name, string transactionId)
        {
            return Model.Rows(name).Where(e => (string)e.Attribute("TransactionId") == transactionId).ToArray();
        }

        internal static bool IsEmpty(string transactionId)
        {
            return Lines("ProductOperation", transactionId).Length == 0;
        }

        /// <summary>The sum of the lines: a refund counts negative.</summary>
        internal static decimal Amount(string transactionId)
        {
            return Lines("ProductOperation", transactionId).Sum(e => (string)e.Attribute("Type") == "Refund" ? -Model.Amount(e, "Amount") : Model.Amount(e, "Amount"));
        }

        internal static decimal Paid(string transactionId)
        {
            return Lines("PaymentOperation", transactionId).Sum(e => Model.Amount(e, "AmountInMainCurrency"));
        }

        internal static bool IsPaid(string transactionId)
        {
            return Paid(transactionId) == Amount(transactionId);
        }

        internal static ProductOperationView Refund(ProductOperationView operation, string transactionId)
        {
            XElement row = Model.Element("ProductOperation", operation);
            row.SetAttributeValue("Id", Model.NewId("ProductOperation"));
            row.SetAttributeValue("TransactionId", transactionId);
            row.SetAttributeValue("Type", operation.Type == ProductOperationTypeEnum.Refund ? "Sale" : "Refund");
            Model.Insert(row);
            return Model.View<ProductOperationView>(row);
        }

        internal static TransactionView View(XElement row)
        {
            TransactionView transaction = Model.View<TransactionView>(row);
            if (transaction != null && !transaction.Closed)
                transaction.Amount = Amount(transaction.Id);
            return transaction;
        }
    }

    public class TransactionServiceManager
    {
        private static readonly TransactionServiceManager _myInstance = new TransactionServiceManager();
        private XElement _persistence;

        public static TransactionServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        /// <summary>A new transaction of the shift, or null without a shift.</summary>
        public TransactionView CreateTransaction(LoginView login, ShiftView shift)
        {
            if (shift == null || Model.Row("Shift", shift.Id) == null)
                return null;
            XElement row = Model.Add("Transaction", new XAttribute("ShiftId", shift.Id));
            Model.Set(row, "StringRepresentation", Model.Value(row, "Id"));
            return Transactions.View(row);
        }

        public TransactionView[] GetTransactions(LoginView login, ShiftView shift)
        {
            return Model.Rows("Transaction").Where(e => shift != null && (string)e.Attribute("ShiftId") == shift.Id).Select(Transactions.View).ToArray();
        }

        public TransactionView GetTransaction(LoginView login, string id)
        {
            return Transactions.View(Model.Row("Transaction", id));
        }

        public ProductOperationView[] GetProductOperations(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return transaction == null ? new ProductOperationView[0] : Transactions.Lines("ProductOperation", transaction.Id).Select(Model.View<ProductOperationView>).ToArray();
        }

        public PaymentOperationView[] GetPaymentOperations(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return transaction == null ? new PaymentOperationView[0] : Transactions.Lines("PaymentOperation", transaction.Id).Select(Model.View<PaymentOperationView>).ToArray();
        }

        /// <summary>A line needs a product of the catalog and a quantity.</summary>
        public ValidationView ValidateProductOperation(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            if (productOperation == null || Model.Row("Product", productOperation.ProductId) == null)
                return Model.Refused("Choose a product.");
            if (productOperation.Quantity <= 0)
                return Model.Refused("The quantity must be positive.");
            return new ValidationView(true);
        }

        /// <summary>Adds the line to the transaction: its amount is the quantity at the unit price.</summary>
        public ValidationView AddProductOperation(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            ValidationView validation = ValidateProductOperation(login, shift, transaction, productOperation);
            if (!validation.Value)
                return validation;
            productOperation.Id = Model.NewId("ProductOperation");
            productOperation.TransactionId = transaction.Id;
            productOperation.Amount = productOperation.Quantity * productOperation.UnitPrice;
            Model.Insert(Model.Element("ProductOperation", productOperation));
            return validation;
        }

        public ValidationView ValidateRemoveProductOperation(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            XElement row = Model.Row("ProductOperation", productOperation == null ? null : productOperation.Id);
            return row != null && Model.Value(row, "TransactionId") == transaction.Id ? new ValidationView(true) : Model.Refused("This line is not one of the transaction.");
        }

        public ValidationView RemoveProductOperation(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            ValidationView validation = ValidateRemoveProductOperation(login, shift, transaction, productOperation);
            if (validation.Value)
                Model.Row("ProductOperation", productOperation.Id).Remove();
            return validation;
        }

        /// <summary>A line of an ended transaction is cancelled at once; one of the open transaction with the deletion right.</summary>
        public ProductOperationDeletionModeEnum? GetProductOperationDeletionMode(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            XElement row = Model.Row("ProductOperation", productOperation == null ? null : productOperation.Id);
            if (row == null)
                return null;
            return Model.Flag(Model.Row("Transaction", Model.Value(row, "TransactionId")), "Closed") ? ProductOperationDeletionModeEnum.Realtime : ProductOperationDeletionModeEnum.Asynchronous;
        }

        public ValidationView ValidateCancelProductOperation(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, ProductCancellationModeEnum mode)
        {
            return Model.Row("ProductOperation", productOperation == null ? null : productOperation.Id) != null ? new ValidationView(true) : Model.Refused("This line is unknown.");
        }

        /// <summary>A line of the open transaction is taken out of it; one of an ended transaction is refunded in this one.</summary>
        public ProductOperationView[] CancelProductOperation(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, ProductCancellationModeEnum mode)
        {
            XElement row = Model.Row("ProductOperation", productOperation.Id);
            if (Model.Flag(Model.Row("Transaction", Model.Value(row, "TransactionId")), "Closed"))
                return new[] { Transactions.Refund(productOperation, transaction.Id) };
            row.Remove();
            return new ProductOperationView[0];
        }

        /// <summary>The transaction ends when its payments equal its amount.</summary>
        public ValidationView CloseTransaction(LoginView login, ShiftView shift, TransactionView transaction)
        {
            XElement row = Model.Row("Transaction", transaction == null ? null : transaction.Id);
            if (row == null)
                return Model.Refused("The transaction is unknown.");
            if (!Transactions.IsPaid(transaction.Id))
                return Model.Refused("The transaction is not paid.");
            Model.Set(row, "Amount", Transactions.Amount(transaction.Id));
            Model.Set(row, "Closed", true);
            return new ValidationView(true);
        }

        /// <summary>What the services change until EndPersistence is kept (true) or undone (false).</summary>
        public ValidationView BeginPersistence(LoginView login, ShiftView shift, TransactionView transaction)
        {
            _persistence = new XElement(Model.Server);
            return new ValidationView(true);
        }

        public ValidationView EndPersistence(bool commit)
        {
            if (!commit && _persistence != null)
            {
                Model.Server.RemoveNodes();
                Model.Server.Add(_persistence.Nodes());
            }
            _persistence = null;
            return new ValidationView(true);
        }

        public ValidationView GetTransactionRight(LoginView login, ShiftView shift, TransactionView transaction, TransactionFunctionEnum function)
        {
            return Users.Right(login.Id, function.ToString());
        }

        /// <summary>The Discount element: Percent of the amount off from an amount of Threshold on.</summary>
        public ProductOperationView GetTransactionDiscountProductOperation(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            XElement discount = Model.Rows("Discount").FirstOrDefault();
            decimal amount = Transactions.Amount(transaction.Id);
            if (discount == null || amount < Model.Amount(discount, "Threshold"))
                return null;
            decimal off = Math.Round(amount * Model.Amount(discount, "Percent") / 100, 2);
            return new ProductOperationView { ProductId = Model.Value(discount, "ProductId"), Type = ProductOperationTypeEnum.Refund, Quantity = 1, UnitPrice = off, Amount = off, StringRepresentation = Model.Value(discount, "StringRepresentation") };
        }

        public System.Drawing.Image GetTransactionLogo(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return null;
        }

        private static InvoiceReportView[] Invoices(Func<InvoiceReportView, bool> where)
        {
            return Model.Views<InvoiceReportView>("InvoiceReport").Where(where).ToArray();
        }

        public InvoiceReportView[] GetInvoiceReportsForEndTransaction(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return Invoices(i => i.ProductionMode != InvoiceProductionModeEnum.OnDemand);
        }

        public InvoiceReportView[] GetInvoiceReportsForTransactionBatch(LoginView login, ShiftView shift, TransactionView[] transactions)
        {
            return Invoices(i => i.ProductionMode == InvoiceProductionModeEnum.AutomaticAfterTransaction);
        }

        public InvoiceReportView[] GetInvoiceReportsOnDemandWithReducedFormat(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return Invoices(i => i.ProductionMode == InvoiceProductionModeEnum.OnDemand && !Model.Flag(Model.Row("InvoiceReport", i.Id), "Standard"));
        }

        public InvoiceReportView[] GetInvoiceReportsOnDemandWithStandardFormat(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return Invoices(i => i.ProductionMode == InvoiceProductionModeEnum.OnDemand && Model.Flag(Model.Row("InvoiceReport", i.Id), "Standard"));
        }

        /// <summary>The invoice: the transaction's lines, then the addressee's attributes.</summary>
        public ReportDocument GetInvoiceReport(LoginView login, ShiftView shift, TransactionView transaction, AttributeView[] attributes, InvoiceReportView invoiceReport)
        {
            return Catalog.Report(GetProductOperations(login, shift, transaction).Cast<object>().Concat(attributes ?? new AttributeView[0]).ToArray());
        }

        /// <summary>The server prints on its invoice printer: a file of CashDesk/Invoices.</summary>
        public ValidationView PrintInvoiceReport(LoginView login, ShiftView shift, TransactionView transaction, AttributeView[] attributes, InvoiceReportView invoiceReport)
        {
            string folder = Path.Combine(Path.Combine(Model.Root, "CashDesk"), "Invoices");
            Directory.CreateDirectory(folder);
            using (ReportDocument report = GetInvoiceReport(login, shift, transaction, attributes, invoiceReport))
                report.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.CrystalReport, Path.Combine(folder, transaction.Id + "-" + invoiceReport.Id + ".txt"));
            return new ValidationView(true);
        }

        public ValidationView PrintInvoiceReports(LoginView login, ShiftView shift, TransactionView[] transactions, object unused, InvoiceReportView invoiceReport)
        {
            foreach (TransactionView transaction in transactions)
                PrintInvoiceReport(login, shift, transaction, null, invoiceReport);
            return new ValidationView(true);
        }

        /// <summary>An invoice that captures its addressee needs a known customer, else the addressee's attributes.</summary>
        public ValidationView ValidateInvoiceAttribute(LoginView login, ShiftView shift, TransactionView transaction, string b2bCustomerId, InvoiceReportView invoiceReport)
        {
            return Model.Row("B2BCustomer", b2bCustomerId) != null || Model.Row("B2CCustomer", b2bCustomerId) != null ? new ValidationView(true) : Model.Refused("The invoice needs its addressee.");
        }

        /// <summary>The attributes of an invoice's addressee (InvoiceAttribute elements).</summary>
        public AttributeTypeView[] GetInvoiceAttributeTypes(LoginView login, ShiftView shift, TransactionView transaction, InvoiceReportView invoiceReport)
        {
            return Model.Views<AttributeTypeView>("InvoiceAttribute");
        }

        public ReportDocument GetTransactionReport(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return Catalog.Report(GetProductOperations(login, shift, transaction).Cast<object>().Concat(GetPaymentOperations(login, shift, transaction)).ToArray());
        }

        /// <summary>An order voucher line is paid by the order: it is booked with a payment of its amount.</summary>
        public ValidationView UpdateShiftFromOrderVoucher(LoginView login, ShiftView shift, TransactionView transaction)
        {
            decimal vouchers = Transactions.Lines("ProductOperation", transaction.Id).Where(e => Model.Flag(e, "OrderVoucher")).Sum(e => Model.Amount(e, "Amount"));
            if (vouchers != 0)
                Model.Add("PaymentOperation", new XAttribute("TransactionId", transaction.Id), new XAttribute("AmountInMainCurrency", vouchers), new XAttribute("StringRepresentation", "Order voucher"));
            return new ValidationView(true);
        }
    }

    public class PaymentOperationServiceManager
    {
        private static readonly PaymentOperationServiceManager _myInstance = new PaymentOperationServiceManager();

        public static PaymentOperationServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public PaymentTypeView GetPaymentType(LoginView login, string id)
        {
            return Model.View<PaymentTypeView>(Model.Row("PaymentType", id));
        }

        private static PaymentTypeView OfKind(string kind, string referenceId)
        {
            return Model.View<PaymentTypeView>(Model.Row("PaymentType", referenceId)) ?? Model.View<PaymentTypeView>(Model.Rows("PaymentType").FirstOrDefault(e => (string)e.Attribute("Kind") == kind));
        }

        public PaymentTypeView[] GetPaymentTypes(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return Model.Views<PaymentTypeView>("PaymentType");
        }

        /// <summary>
        /// A payment of the transaction: of the sign of the amount due and not above it, but for
        /// cash, of which what is above is given back as change (AmountDifferenceInMainCurrency).
        /// </summary>
        public ValidationView AddPaymentOperation(LoginView login, ShiftView shift, TransactionView transaction, PaymentOperationView paymentOperation)
        {
            XElement type = Model.Row("PaymentType", paymentOperation.PaymentTypeId);
            decimal due = Transactions.Amount(transaction.Id) - Transactions.Paid(transaction.Id);
            decimal amount = paymentOperation.AmountInMainCurrency;
            if (type == null)
                return Model.Refused("Choose a payment type.");
            if (amount == 0 || Math.Sign(amount) != Math.Sign(due))
                return Model.Refused("The amount due is " + due.ToString("0.00") + ".");
            if (Math.Abs(amount) > Math.Abs(due) && Model.Value(type, "Kind") != "Cash")
                return Model.Refused("The amount is above the amount due.");
            paymentOperation.AmountDifferenceInMainCurrency = Math.Abs(amount) > Math.Abs(due) ? amount - due : 0;
            paymentOperation.AmountInMainCurrency = amount - paymentOperation.AmountDifferenceInMainCurrency;
            paymentOperation.Id = Model.NewId("PaymentOperation");
            paymentOperation.TransactionId = transaction.Id;
            paymentOperation.StringRepresentation = Model.Value(type, "StringRepresentation");
            Model.Insert(Model.Element("PaymentOperation", paymentOperation));
            return new ValidationView(true);
        }

        public PaymentTypeView GetPaymentTypeForCash(LoginView login, ShiftView shift, TransactionView transaction, string referenceId)
        {
            return OfKind("Cash", referenceId);
        }

        public PaymentTypeView GetPaymentTypeForCreditCard(LoginView login, ShiftView shift, TransactionView transaction, string referenceId)
        {
            return OfKind("CreditCard", referenceId);
        }

        /// <summary>A B2B customer with a MandatoryPaymentTypeId pays the whole amount that way.</summary>
        public PaymentOperationView[] GetMandatoryPaymentOperations(LoginView login, ShiftView shift, TransactionView transaction)
        {
            string paymentType = Model.Value(Model.Row("B2BCustomer", transaction.B2BCustomerId), "MandatoryPaymentTypeId");
            if (paymentType == null)
                return null;
            return new[] { new PaymentOperationView { TransactionId = transaction.Id, PaymentTypeId = paymentType, AmountInMainCurrency = Transactions.Amount(transaction.Id) - Transactions.Paid(transaction.Id) } };
        }

        public ReportDocument GetPaymentReport(LoginView login, ShiftView shift, TransactionView transaction, PaymentOperationView paymentOperation)
        {
            return Catalog.Report(paymentOperation);
        }
    }

    /// <summary>Attributes entered for a transaction (TransactionAttribute elements).</summary>
    public class TransactionAdditionalDataServiceManager
    {
        private static readonly TransactionAdditionalDataServiceManager _myInstance = new TransactionAdditionalDataServiceManager();

        public static TransactionAdditionalDataServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public AttributeView[] GetTransactionAttributes(LoginView login, ShiftView shift, TransactionView transaction)
        {
            return Transactions.Lines("TransactionAttribute", transaction.Id).Select(Model.View<AttributeView>).ToArray();
        }

        public ValidationView ValidateTransactionAttribute(LoginView login, ShiftView shift, TransactionView transaction, AttributeView attribute)
        {
            return attribute != null && !string.IsNullOrEmpty(Convert.ToString(attribute.Value)) ? new ValidationView(true) : Model.Refused("Enter a value.");
        }

        public ValidationView AddTransactionAttribute(LoginView login, ShiftView shift, TransactionView transaction, AttributeView attribute)
        {
            XElement row = Model.Element("TransactionAttribute", attribute);
            row.SetAttributeValue("TransactionId", transaction.Id);
            Model.Insert(row);
            return new ValidationView(true);
        }
    }

    /// <summary>Orders (Order elements) and order payments (OrderPayment elements) of the server.</summary>
    public class OrderServiceManager
    {
        private static readonly OrderServiceManager _myInstance = new OrderServiceManager();

        public static OrderServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public OrderView GetOrder(LoginView login, string id) { return Model.View<OrderView>(Model.Row("Order", id)); }

        /// <summary>The orders in a state (Pending, Produced; null: all those not closed).</summary>
        public OrderView[] GetOrders(Torvozo.Services.LoginView login, string state)
        {
            return Model.Views<OrderView>("Order", e => state == null ? (string)e.Attribute("State") != "Closed" : (string)e.Attribute("State") == state);
        }

        public OrderPaymentView[] GetOrderPayments(Torvozo.Services.LoginView login)
        {
            return Model.Views<OrderPaymentView>("OrderPayment", e => (string)e.Attribute("State") != "Closed");
        }
        public OrderPaymentView GetOrderPayment(LoginView login, string id) { return Model.View<OrderPaymentView>(Model.Row("OrderPayment", id)); }
        public ShortView GetOrderShortView(LoginView login, string id) { return Model.View<ShortView>(Model.Row("Order", id)); }
        public ShortView GetOrderPaymentShortView(LoginView login, string id) { return Model.View<ShortView>(Model.Row("OrderPayment", id)); }

        /// <summary>A line (ProductOperation element) copied into a transaction or an order.</summary>
        private static void Copy(XElement line, string attribute, string id)
        {
            XElement copy = new XElement(line);
            copy.Name = "ProductOperation";
            copy.SetAttributeValue("Id", Model.NewId("ProductOperation"));
            copy.SetAttributeValue("TransactionId", null);
            copy.SetAttributeValue("OrderId", null);
            copy.SetAttributeValue(attribute, id);
            Model.Insert(copy);
        }

        private static void Pay(TransactionView transaction, XElement paid)
        {
            decimal amount = Model.Amount(paid, "Paid");
            if (amount != 0)
                Model.Add("PaymentOperation", new XAttribute("TransactionId", transaction.Id), new XAttribute("PaymentTypeId", Model.Value(paid, "PaymentTypeId") ?? string.Empty),
                    new XAttribute("AmountInMainCurrency", amount), new XAttribute("StringRepresentation", Model.Value(paid, "StringRepresentation")));
            Model.Set(paid, "State", "Closed");
            Model.Set(paid, "TransactionId", transaction.Id);
        }

        /// <summary>
        /// The order's lines (its ProductOperation elements) into the transaction: to be changed
        /// when the transaction captures the order (its OrderId), else to be closed with what the
        /// order was paid, which must be its amount.
        /// </summary>
        public ValidationView UpdateShiftFromOrder(LoginView login, ShiftView shift, TransactionView transaction, OrderView order)
        {
            XElement row = Model.Row("Order", order == null ? null : order.Id);
            if (row == null || Model.Value(row, "State") == "Closed")
                return Model.Refused("The order is unknown or closed.");
            XElement[] lines = Model.Rows("ProductOperation").Where(e => (string)e.Attribute("OrderId") == order.Id).ToArray();
            if (transaction.OrderId != order.Id && Model.Amount(row, "Paid") < lines.Sum(e => Model.Amount(e, "Amount")))
                return Model.Refused("The order is not paid.");
            foreach (XElement line in lines)
                Copy(line, "TransactionId", transaction.Id);
            if (transaction.OrderId != order.Id)
                Pay(transaction, row);
            return new ValidationView(true);
        }

        /// <summary>The end of a capture: the transaction's lines become the order's.</summary>
        public ValidationView UpdateOrderFromShift(LoginView login, ShiftView shift, TransactionView transaction, OrderView order)
        {
            if (order == null || Model.Row("Order", order.Id) == null)
                return Model.Refused("The order is unknown.");
            Model.Rows("ProductOperation").Where(e => (string)e.Attribute("OrderId") == order.Id).Remove();
            foreach (XElement line in Transactions.Lines("ProductOperation", transaction.Id))
            {
                Copy(line, "OrderId", order.Id);
                line.Remove();
            }
            return new ValidationView(true);
        }

        /// <summary>An order payment closed at the desk: a line of its amount, paid as it was paid.</summary>
        public ValidationView UpdateShiftFromOrderPayment(LoginView login, ShiftView shift, TransactionView transaction, OrderPaymentView orderPayment)
        {
            XElement row = Model.Row("OrderPayment", orderPayment == null ? null : orderPayment.Id);
            if (row == null || Model.Value(row, "State") == "Closed")
                return Model.Refused("The order payment is unknown or closed.");
            Model.Add("ProductOperation", new XAttribute("TransactionId", transaction.Id), new XAttribute("Type", "Sale"), new XAttribute("Quantity", 1),
                new XAttribute("UnitPrice", Model.Amount(row, "Paid")), new XAttribute("Amount", Model.Amount(row, "Paid")), new XAttribute("StringRepresentation", Model.Value(row, "StringRepresentation")));
            Pay(transaction, row);
            return new ValidationView(true);
        }
    }
}
