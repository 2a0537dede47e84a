// Stand-in for the cash desk back end: the catalog (catalogs, price, product, consumer and
// validity categories, products with their price), the currencies and the action pads of the
// server's data. An element with Preferred="true" is the one preferred for a new operation.
using System;
using System.Data;
using System.Linq;
using System.Xml.Linq;
using CrystalDecisions.CrystalReports.Engine;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    internal static class Catalog
    {
        internal static T Preferred<T>(string name) where T : class
        {
            return Model.View<T>(Model.Rows(name).FirstOrDefault(e => Model.Flag(e, "Preferred")));
        }

        internal static ValidationView Known(string name, BaseView view, string what)
        {
            return view != null && Model.Row(name, view.Id) != null ? new ValidationView(true) : Model.Refused("This " + what + " is not available.");
        }

        /// <summary>The products of the operation's catalog and categories (those chosen).</summary>
        internal static ProductView[] Products(ProductOperationView operation)
        {
            return Model.Views<ProductView>("Product").Where(p => operation == null ||
                ((string.IsNullOrEmpty(operation.CatalogId) || p.CatalogId == operation.CatalogId) &&
                 (string.IsNullOrEmpty(operation.ProductCategoryId) || p.ProductCategoryId == operation.ProductCategoryId) &&
                 (string.IsNullOrEmpty(operation.ConsumerCategoryId) || p.ConsumerCategoryId == operation.ConsumerCategoryId) &&
                 (string.IsNullOrEmpty(operation.ValidityCategoryId) || p.ValidityCategoryId == operation.ValidityCategoryId))).ToArray();
        }

        /// <summary>A report of views: one row each, a column per simple property.</summary>
        internal static ReportDocument Report(params object[] views)
        {
            DataTable table = new DataTable("Report");
            foreach (object view in views.Where(v => v != null))
            {
                XElement row = Model.Element("Row", view);
                foreach (XAttribute attribute in row.Attributes().Where(a => !table.Columns.Contains(a.Name.LocalName)))
                    table.Columns.Add(attribute.Name.LocalName);
                DataRow data = table.NewRow();
                foreach (XAttribute attribute in row.Attributes())
                    data[attribute.Name.LocalName] = attribute.Value;
                table.Rows.Add(data);
            }
            ReportDocument report = new ReportDocument();
            report.SetDataSource(table);
            return report;
        }
    }

    public class ProductOperationServiceManager
    {
        private static readonly ProductOperationServiceManager _myInstance = new ProductOperationServiceManager();

        public static ProductOperationServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public CatalogView GetCatalog(LoginView login, string id) { return Model.View<CatalogView>(Model.Row("Catalog", id)); }
        public CatalogView[] GetCatalogs(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Model.Views<CatalogView>("Catalog"); }
        public CatalogView GetPreferredCatalog(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Preferred<CatalogView>("Catalog"); }
        public ValidationView ValidateCatalog(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, CatalogView catalog) { return Catalog.Known("Catalog", catalog, "catalog"); }

        public PriceCategoryView GetPriceCategory(LoginView login, string id) { return Model.View<PriceCategoryView>(Model.Row("PriceCategory", id)); }
        public PriceCategoryView[] GetPriceCategories(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Model.Views<PriceCategoryView>("PriceCategory"); }
        public PriceCategoryView GetPreferredPriceCategory(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Preferred<PriceCategoryView>("PriceCategory"); }
        public ValidationView ValidatePriceCategory(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, PriceCategoryView priceCategory) { return Catalog.Known("PriceCategory", priceCategory, "price category"); }

        public ProductCategoryView GetProductCategory(LoginView login, string id) { return Model.View<ProductCategoryView>(Model.Row("ProductCategory", id)); }
        public ProductCategoryView[] GetProductCategories(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Model.Views<ProductCategoryView>("ProductCategory"); }
        public ProductCategoryView GetPreferredProductCategory(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Preferred<ProductCategoryView>("ProductCategory"); }
        public ValidationView ValidateProductCategory(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, ProductCategoryView productCategory) { return Catalog.Known("ProductCategory", productCategory, "product category"); }

        public ConsumerCategoryView GetConsumerCategory(LoginView login, string id) { return Model.View<ConsumerCategoryView>(Model.Row("ConsumerCategory", id)); }
        public ConsumerCategoryView[] GetConsumerCategories(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Model.Views<ConsumerCategoryView>("ConsumerCategory"); }
        public ConsumerCategoryView GetPreferredConsumerCategory(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Preferred<ConsumerCategoryView>("ConsumerCategory"); }
        public ValidationView ValidateConsumerCategory(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, ConsumerCategoryView consumerCategory) { return Catalog.Known("ConsumerCategory", consumerCategory, "consumer category"); }

        public ValidityCategoryView GetValidityCategory(LoginView login, string id) { return Model.View<ValidityCategoryView>(Model.Row("ValidityCategory", id)); }
        public ValidityCategoryView[] GetValidityCategories(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Model.Views<ValidityCategoryView>("ValidityCategory"); }
        public ValidityCategoryView GetPreferredValidityCategory(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Preferred<ValidityCategoryView>("ValidityCategory"); }
        public ValidationView ValidateValidityCategory(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, ValidityCategoryView validityCategory) { return Catalog.Known("ValidityCategory", validityCategory, "validity category"); }

        public ProductView GetProduct(LoginView login, string id) { return Model.View<ProductView>(Model.Row("Product", id)); }
        public ProductView[] GetProducts(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Products(productOperation); }
        public ProductView GetPreferredProduct(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation) { return Catalog.Products(productOperation).FirstOrDefault(p => Model.Flag(Model.Row("Product", p.Id), "Preferred")); }

        public ProductView[] GetProductsFromCategories(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, ProductTypeFilterEnum filter)
        {
            return Catalog.Products(productOperation);
        }

        /// <summary>The product must be one of the operation's catalog; it comes with its own categories.</summary>
        public ValidationView ValidateProduct(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, ProductView product)
        {
            return product != null && Catalog.Products(new ProductOperationView { CatalogId = productOperation.CatalogId }).Any(p => p.Id == product.Id) ? new ValidationView(true) : Model.Refused("This product is not available in the catalog chosen.");
        }

        public ValidationView GetProductRight(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, ProductFunctionEnum function)
        {
            return Users.Right(login.Id, function.ToString());
        }

        public ValidationView ValidateDeposit(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            return GetProductRight(login, shift, transaction, productOperation, ProductFunctionEnum.Deposit);
        }

        /// <summary>The cash desk's QuantityFilter element (MinValue, MaxValue, DefaultValue, Threshold).</summary>
        private static XElement QuantityFilter
        {
            get { return Model.Rows("QuantityFilter").FirstOrDefault() ?? new XElement("QuantityFilter"); }
        }

        public NumericAttributeTypeView GetQuantityFilter(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            NumericAttributeTypeView filter = Model.View<NumericAttributeTypeView>(QuantityFilter);
            filter.DefaultValue = Model.Amount(QuantityFilter, "DefaultValue");
            return filter;
        }

        public int GetQuantityThreshold(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            return (int)Model.Parse(Model.Value(QuantityFilter, "Threshold") ?? "-1", typeof(int));
        }

        public ValidityStartDatePreferenceView GetValidityStartDatePreference(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            return Model.View<ValidityStartDatePreferenceView>(Model.Rows("ValidityStartDatePreference").FirstOrDefault()) ?? new ValidityStartDatePreferenceView();
        }

        /// <summary>A validity starts today at the earliest and within the days of ValidityStartDays (a year by default).</summary>
        public DateAttributeTypeView GetValidityStartDateFilter(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            int days = (int)Model.Parse(Model.Value(QuantityFilter, "ValidityStartDays") ?? "365", typeof(int));
            return new DateAttributeTypeView { DateType = DateAttributeTypeEnum.Date, AttributeValueRestrictions = days > 0 ? AttributeValueRestrictionsEnum.NoRestrictions : AttributeValueRestrictionsEnum.None, MinValue = DateTime.Today, MaxValue = DateTime.Today.AddDays(days), DefaultValue = DateTime.Today };
        }

        public DateAttributeTypeView GetValidityStartTimeFilter(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            ValidityCategoryView validity = GetValidityCategory(login, productOperation == null ? null : productOperation.ValidityCategoryId);
            bool timeBased = validity != null && validity.IsTimeBased;
            return new DateAttributeTypeView { DateType = timeBased ? DateAttributeTypeEnum.BeginningTime : DateAttributeTypeEnum.None, AttributeValueRestrictions = timeBased ? AttributeValueRestrictionsEnum.NoRestrictions : AttributeValueRestrictionsEnum.None, MinValue = DateTime.Today, MaxValue = DateTime.Today.AddDays(1).AddTicks(-1), DefaultValue = DateTime.Now };
        }

        public IssuingMediaTypeEnum? GetPreferredIssuingMediaType(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            string medium = Model.Value(Model.CashDesk, "IssuingMediaType");
            return medium == null ? (IssuingMediaTypeEnum?)null : (IssuingMediaTypeEnum)Model.Parse(medium, typeof(IssuingMediaTypeEnum));
        }

        /// <summary>
        /// A medium of the cash desk's IssuingMediaTypes; a card reference is one on a keycard, a paper
        /// reference one on a barcode ticket, All any of them.
        /// </summary>
        public ValidationView ValidatePreferredIssuingMediaType(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, IssuingMediaTypeEnum issuingMediaType)
        {
            string[] media = (Model.Value(Model.CashDesk, "IssuingMediaTypes") ?? string.Empty).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            IssuingMediaTypeEnum medium = issuingMediaType == IssuingMediaTypeEnum.CardReference ? IssuingMediaTypeEnum.Keycard : issuingMediaType == IssuingMediaTypeEnum.PaperReference ? IssuingMediaTypeEnum.Barcode : issuingMediaType;
            return (medium == IssuingMediaTypeEnum.All && media.Length > 0) || media.Contains(medium.ToString()) ? new ValidationView(true) : Model.Refused("This cash desk does not issue on " + issuingMediaType + ".");
        }

        /// <summary>The operation's texts: its product, then its categories.</summary>
        public ValidationView SetProductOperationStringRepresentations(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            ProductView product = GetProduct(login, productOperation.ProductId);
            productOperation.PrimaryShortStringRepresentation = product == null ? string.Empty : product.StringRepresentation;
            productOperation.SecondaryShortStringRepresentation = string.Join(" ", new BaseView[] { GetConsumerCategory(login, productOperation.ConsumerCategoryId), GetValidityCategory(login, productOperation.ValidityCategoryId) }.Where(v => v != null).Select(v => v.StringRepresentation).ToArray());
            productOperation.StringRepresentation = productOperation.PrimaryShortStringRepresentation;
            return new ValidationView(true);
        }

        /// <summary>The validity ends after the Days of the validity category; without them it has no end.</summary>
        public ValidationView SetProductValidityEndDate(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            string days = Model.Value(Model.Row("ValidityCategory", productOperation.ValidityCategoryId), "Days");
            productOperation.NoValidityEndDate = days == null;
            productOperation.ValidityEndDate = days == null ? DateTime.MaxValue : productOperation.ValidityStartDate.Date.AddDays(int.Parse(days)).AddTicks(-1);
            return new ValidationView(true);
        }

        public string FormatProductValidityPeriod(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            if (productOperation.NoValidityEndDate || productOperation.ValidityStartDate == DateTime.MinValue)
                return null;
            return productOperation.ValidityStartDate.ToShortDateString() + " - " + productOperation.ValidityEndDate.ToShortDateString();
        }

        public ReportDocument GetProductReport(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            return Catalog.Report(productOperation);
        }
    }

    public class ProductAdditionalDataServiceManager
    {
        private static readonly ProductAdditionalDataServiceManager _myInstance = new ProductAdditionalDataServiceManager();

        public static ProductAdditionalDataServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public ValidationView StartProductAttributesEdition(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, AttributeEditionModeEnum mode)
        {
            return new ValidationView(productOperation != null);
        }

        public ValidationView StopProductAttributesEdition(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, AttributeEditionModeEnum mode)
        {
            return new ValidationView(true);
        }
    }

    public class CurrencyServiceManager
    {
        private static readonly CurrencyServiceManager _myInstance = new CurrencyServiceManager();

        public static CurrencyServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public CurrencyView GetMainCurrency(LoginView login)
        {
            return Catalog.Preferred<CurrencyView>("Currency");
        }

        public CurrencyView GetCurrency(LoginView login, string id)
        {
            return Model.View<CurrencyView>(Model.Row("Currency", id));
        }

        public string Format(decimal amount, CurrencyView currency)
        {
            return (currency == null ? string.Empty : currency.Symbol + " ") + amount.ToString("N2");
        }
    }

    /// <summary>The action pads: ActionPad elements (Role) of Panel elements of Button elements (Text, Action, ReferenceIds).</summary>
    public class ActionPadServiceManager
    {
        private static readonly ActionPadServiceManager _myInstance = new ActionPadServiceManager();

        public static ActionPadServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public ActionPadView GetMainActionPad(Torvozo.Services.LoginView login, ActionPadRoleEnum role)
        {
            XElement pad = Model.Rows("ActionPad").FirstOrDefault(e => (string)e.Attribute("Role") == role.ToString());
            if (pad == null)
                return null;
            return new ActionPadView
            {
                Panels = pad.Elements("Panel").Select(panel => new ActionPadPanelView
                {
                    Id = Model.Value(panel, "Id"),
                    StringRepresentation = Model.Value(panel, "StringRepresentation"),
                    Buttons = panel.Elements("Button").Select(Model.View<ActionInfoView>).ToArray(),
                }).ToArray(),
            };
        }
    }
}
