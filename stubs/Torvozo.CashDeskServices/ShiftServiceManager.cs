// Stand-in for the cash desk back end: the shifts of the cash desks (Shift elements: cash desk,
// user, open, accounting and close dates) and their money movements. A Normal login works on the
// open shift of its cash desk or opens a new one; Adjustment and SemiPayment logins pick one of
// the cash desk's shifts.
using System;
using System.Linq;
using System.Xml.Linq;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    public class ShiftServiceManager
    {
        private static readonly ShiftServiceManager _myInstance = new ShiftServiceManager();

        public static ShiftServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        private static bool Picks(LoginView login)
        {
            return login.LoginMode == LoginModeEnum.Adjustment || login.LoginMode == LoginModeEnum.SemiPayment;
        }

        private static XElement[] Shifts
        {
            get { return Model.Rows("Shift").Where(e => (string)e.Attribute("CashDeskId") == Model.Value(Model.CashDesk, "Id")).ToArray(); }
        }

        private static XElement CurrentOpenShift
        {
            get { return Shifts.FirstOrDefault(e => e.Attribute("CloseDate") == null); }
        }

        /// <summary>The shifts of this cash desk, the latest accounting date first.</summary>
        public ShiftView[] GetShifts(LoginView login)
        {
            return Shifts.Select(Model.View<ShiftView>).OrderByDescending(s => s.AccountingDate).ToArray();
        }

        public bool IsExistingCurrentShift(LoginView login)
        {
            return Picks(login) ? Shifts.Length > 0 : CurrentOpenShift != null;
        }

        /// <summary>The open shift of the cash desk must be the login's own.</summary>
        public ValidationView ValidateCurrentShift(LoginView login)
        {
            XElement shift = CurrentOpenShift;
            if (!Picks(login) && shift != null && Model.Value(shift, "UserId") != login.UserId)
                return Model.Refused("Shift " + Model.Value(shift, "StringRepresentation") + " of " + Model.Value(Model.Row("User", Model.Value(shift, "UserId")), "StringRepresentation") + " is still open at this cash desk.");
            return new ValidationView(true);
        }

        public ShiftView GetCurrentShift(LoginView login)
        {
            return Picks(login) ? null : Model.View<ShiftView>(CurrentOpenShift);
        }

        public ShiftView GetShift(LoginView login, string shiftId)
        {
            return Model.View<ShiftView>(Model.Row("Shift", shiftId));
        }

        /// <summary>A new open shift of the login at its cash desk, today's accounting date.</summary>
        public ShiftView CreateShift(LoginView login)
        {
            if (Picks(login) || Model.CashDesk == null)
                return null;
            XElement shift = Model.Add("Shift", new XAttribute("CashDeskId", Model.Value(Model.CashDesk, "Id")), new XAttribute("UserId", login.UserId ?? string.Empty),
                new XAttribute("OpenDate", Model.Text(DateTime.Now)), new XAttribute("AccountingDate", Model.Text(DateTime.Today)));
            Model.Set(shift, "StringRepresentation", Model.Value(Model.CashDesk, "ShortName") + " " + DateTime.Now.ToString("g"));
            return Model.View<ShiftView>(shift);
        }

        /// <summary>A closed shift is opened only to be picked (Adjustment, SemiPayment).</summary>
        public ValidationView OpenShift(LoginView login, ShiftView shift)
        {
            XElement row = Model.Row("Shift", shift == null ? null : shift.Id);
            if (row == null)
                return Model.Refused("The shift is unknown.");
            if (row.Attribute("CloseDate") != null && !Picks(login))
                return Model.Refused("Shift " + Model.Value(row, "StringRepresentation") + " is closed.");
            Model.Set(row, "LoginId", login.Id);
            return new ValidationView(true);
        }

        /// <summary>The report of a shift: the cash desk's shifts, the shift's transactions, or (the operations, the daily action) their operations and the money movements.</summary>
        public CrystalDecisions.CrystalReports.Engine.ReportDocument GetShiftReport(LoginView login, ShiftView shift, ReportTypeEnum reportType)
        {
            XElement[] transactions = Model.Rows("Transaction").Where(e => (string)e.Attribute("ShiftId") == shift.Id).ToArray();
            if (reportType == ReportTypeEnum.Shifts)
                return Catalog.Report(GetShifts(login).Cast<object>().ToArray());
            if (reportType == ReportTypeEnum.Transactions)
                return Catalog.Report(transactions.Select(Transactions.View).Cast<object>().ToArray());
            ProductOperationView[] operations = transactions.SelectMany(e => Transactions.Lines("ProductOperation", (string)e.Attribute("Id"))).Select(Model.View<ProductOperationView>).ToArray();
            MoneyMovementView[] movements = Model.Rows("MoneyMovement").Where(e => (string)e.Attribute("ShiftId") == shift.Id).Select(Model.View<MoneyMovementView>).ToArray();
            return Catalog.Report(operations.Cast<object>().Concat(movements).ToArray());
        }

        public ShiftPreferenceView GetShiftPreference(LoginView login, ShiftView shift)
        {
            return new ShiftPreferenceView { DisplayTurnover = Model.Value(Model.CashDesk, "DisplayTurnover") == "true" };
        }

        /// <summary>The amounts of the shift's closed transactions.</summary>
        public decimal GetShiftTurnoverInMainCurrency(LoginView login, ShiftView shift)
        {
            return Model.Rows("Transaction").Where(e => (string)e.Attribute("ShiftId") == shift.Id && Model.Flag(e, "Closed")).Sum(e => Model.Amount(e, "Amount"));
        }

        public ValidationView GetShiftRight(LoginView login, ShiftView shift, ShiftFunctionEnum function)
        {
            return Users.Right(login.Id, function.ToString());
        }

        public ValidationView ValidateCloseShift(LoginView login, ShiftView shift)
        {
            if (Model.Rows("Transaction").Any(e => (string)e.Attribute("ShiftId") == shift.Id && !Model.Flag(e, "Closed") && !Transactions.IsEmpty((string)e.Attribute("Id"))))
                return Model.Refused("A transaction of the shift is not ended.");
            return new ValidationView(true);
        }

        public ValidationView SetShiftAccountingDate(LoginView login, ShiftView shift, DateTime accountingDate)
        {
            Model.Set(Model.Row("Shift", shift.Id), "AccountingDate", accountingDate.Date);
            return new ValidationView(true);
        }

        public ValidationView CloseShift(LoginView login, ShiftView shift)
        {
            ValidationView validation = ValidateCloseShift(login, shift);
            if (validation.Value)
                Model.Set(Model.Row("Shift", shift.Id), "CloseDate", DateTime.Now);
            return validation;
        }

        public ValidationView ValidateCancelTransaction(LoginView login, ShiftView shift, TransactionView currentTransaction, TransactionView transactionToCancel)
        {
            XElement row = Model.Row("Transaction", transactionToCancel == null ? null : transactionToCancel.Id);
            if (row == null || !Model.Flag(row, "Closed") || Model.Flag(row, "Cancelled"))
                return Model.Refused("Only an ended transaction can be cancelled, once.");
            return new ValidationView(true);
        }

        /// <summary>
        /// Cancels an ended transaction into the current one: a refund line for each of its
        /// operations, and with its payments (CancelProductAndPayment...) each payment given back.
        /// </summary>
        public ProductOperationView[] CancelTransaction(LoginView login, ShiftView shift, TransactionView currentTransaction, TransactionView transactionToCancel, TransactionCancellationModeEnum mode)
        {
            Model.Set(Model.Row("Transaction", transactionToCancel.Id), "Cancelled", true);
            if (mode == TransactionCancellationModeEnum.CancelProductAndPayment || mode == TransactionCancellationModeEnum.CancelProductAndPaymentWithNegativeSales)
                foreach (XElement payment in Transactions.Lines("PaymentOperation", transactionToCancel.Id))
                    Model.Add("PaymentOperation", new XAttribute("TransactionId", currentTransaction.Id), new XAttribute("PaymentTypeId", Model.Value(payment, "PaymentTypeId") ?? string.Empty),
                        new XAttribute("AmountInMainCurrency", -Model.Amount(payment, "AmountInMainCurrency")), new XAttribute("StringRepresentation", Model.Value(payment, "StringRepresentation")));
            return Model.Views<ProductOperationView>("ProductOperation", e => (string)e.Attribute("TransactionId") == transactionToCancel.Id)
                .Select(o => Transactions.Refund(o, currentTransaction.Id)).ToArray();
        }
    }

    public class MoneyServiceManager
    {
        private static readonly MoneyServiceManager _myInstance = new MoneyServiceManager();

        public static MoneyServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public ValidationView AddMoneyMovement(LoginView login, ShiftView shift, MoneyMovementView movement)
        {
            if (shift == null || Model.Row("Shift", shift.Id) == null)
                return Model.Refused("There is no shift to book the movement on.");
            if (movement.Amount <= 0)
                return Model.Refused("The amount must be positive.");
            XElement row = Model.Element("MoneyMovement", movement);
            row.SetAttributeValue("ShiftId", shift.Id);
            row.SetAttributeValue("Id", Model.NewId("MoneyMovement"));
            Model.Insert(row);
            return new ValidationView(true);
        }
    }
}
