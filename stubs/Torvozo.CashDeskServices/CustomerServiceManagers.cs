// Stand-in for the cash desk back end: B2B (companies) and B2C (private) customers, their families
// and the attributes entered for them (B2BCustomer, B2CCustomer, Family elements).
using System;
using System.Linq;
using System.Xml.Linq;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    public class B2BCustomerServiceManager
    {
        private static readonly B2BCustomerServiceManager _myInstance = new B2BCustomerServiceManager();

        public static B2BCustomerServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public B2BCustomerView GetB2BCustomer(LoginView login, string id) { return Model.View<B2BCustomerView>(Model.Row("B2BCustomer", id)); }
        public B2BCustomerView[] GetB2BCustomers(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Model.Views<B2BCustomerView>("B2BCustomer"); }
        public B2BCustomerView GetPreferredB2BCustomer(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Preferred<B2BCustomerView>("B2BCustomer"); }
        public ValidationView ValidateB2BCustomer(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, B2BCustomerView b2bCustomer) { return Catalog.Known("B2BCustomer", b2bCustomer, "customer"); }

        public ValidationView GetB2BCustomerRight(LoginView login, ShiftView shift, TransactionView transaction, B2BCustomerFunctionEnum function)
        {
            return Users.Right(login.Id, "B2BCustomer" + function);
        }

        public ValidationView SetTransactionB2BCustomer(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, B2BCustomerView b2bCustomer)
        {
            transaction.B2BCustomerId = b2bCustomer == null ? null : b2bCustomer.Id;
            Model.Set(Model.Row("Transaction", transaction.Id), "B2BCustomerId", transaction.B2BCustomerId);
            return new ValidationView(true);
        }
    }

    public class B2BCustomerAdditionalDataServiceManager
    {
        private static readonly B2BCustomerAdditionalDataServiceManager _myInstance = new B2BCustomerAdditionalDataServiceManager();

        public static B2BCustomerAdditionalDataServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public AttributeView[] GetB2BCustomerAttributes(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, B2BCustomerView b2bCustomer)
        {
            return Transactions.Lines("B2BCustomerAttribute", transaction.Id).Select(Model.View<AttributeView>).ToArray();
        }

        public ValidationView ValidateB2BCustomerAttribute(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, B2BCustomerView b2bCustomer, AttributeView attribute)
        {
            return TransactionAdditionalDataServiceManager.MyInstance.ValidateTransactionAttribute(login, shift, transaction, attribute);
        }

        public ValidationView AddB2BCustomerAttribute(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, B2BCustomerView b2bCustomer, AttributeView attribute)
        {
            XElement row = Model.Element("B2BCustomerAttribute", attribute);
            row.SetAttributeValue("TransactionId", transaction.Id);
            Model.Insert(row);
            return new ValidationView(true);
        }
    }

    public class B2CCustomerServiceManager
    {
        private static readonly B2CCustomerServiceManager _myInstance = new B2CCustomerServiceManager();

        public static B2CCustomerServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public B2CCustomerView GetB2CCustomer(LoginView login, string id) { return Model.View<B2CCustomerView>(Model.Row("B2CCustomer", id)); }
        public ShortView GetB2CCustomerShortView(LoginView login, string id) { return Model.View<ShortView>(Model.Row("B2CCustomer", id)); }
        public B2CCustomerView[] GetB2CCustomers(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Model.Views<B2CCustomerView>("B2CCustomer"); }
        public B2CCustomerView GetPreferredB2CCustomer(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Preferred<B2CCustomerView>("B2CCustomer"); }
        public ValidationView ValidateB2CCustomer(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, B2CCustomerView b2cCustomer) { return Catalog.Known("B2CCustomer", b2cCustomer, "customer"); }

        public FamilyView GetPreferredFamily(LoginView login, B2CCustomerView b2cCustomer)
        {
            return b2cCustomer == null ? null : Model.View<FamilyView>(Model.Row("Family", Model.Value(Model.Row("B2CCustomer", b2cCustomer.Id), "FamilyId")));
        }

        /// <summary>The family of the customer (without customer, nothing to keep).</summary>
        public ValidationView SetPreferredFamily(LoginView login, B2CCustomerView b2cCustomer, string familyId)
        {
            if (b2cCustomer == null)
                return new ValidationView(true);
            XElement row = Model.Row("B2CCustomer", b2cCustomer.Id);
            if (row == null || (familyId != null && Model.Row("Family", familyId) == null))
                return Model.Refused("The customer or the family is unknown.");
            Model.Set(row, "FamilyId", familyId);
            return new ValidationView(true);
        }

        /// <summary>The choice of the addressee: the customers of the transaction's lines.</summary>
        public ListAttributeTypeView GetTransactionB2CCustomers(LoginView login, ShiftView shift, TransactionView transaction)
        {
            ListItemView[] customers = Transactions.Lines("ProductOperation", transaction.Id).Select(e => Model.Row("B2CCustomer", Model.Value(e, "B2CCustomerId"))).Where(e => e != null).Distinct().Select(Model.View<ListItemView>).ToArray();
            return new ListAttributeTypeView { Id = "B2CCustomer", StringRepresentation = "Customer", List = customers, DefaultValue = customers.FirstOrDefault() };
        }
    }

    public class FamilyServiceManager
    {
        private static readonly FamilyServiceManager _myInstance = new FamilyServiceManager();

        public static FamilyServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public FamilyView GetFamily(LoginView login, string id)
        {
            return Model.View<FamilyView>(Model.Row("Family", id));
        }
    }
}
