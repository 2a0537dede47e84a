/*
 * Holds the configurator's right check and its window managers. The list managers only pass a
 * fixed title and the given objects to ListWindowManager. Each limited pad loads a full,
 * unfiltered list from its service manager and keeps only the requested ids through Limited.To,
 * the filter they share. The preference pad shows every catalog.
 */
using System.Linq;
using Torvozo.CashDeskServices;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using LoginView = Torvozo.Services.LoginView;

namespace Torvozo.ConfiguratorApplication
{
    public static class ConfiguratorApplicationHelper
    {
        /// <summary>
        /// Granted only when the Value of the service's answer is true for the function
        /// DisplayPreferences.
        /// </summary>
        public static bool IsDisplayPreferenceObjectPadAllowed(LoginView login)
        {
            return ApplicationServiceManager.MyInstance.IsFunctionAllowed(login, "DisplayPreferences").Value;
        }
    }

    public class B2BCustomerListWindowManager : ListWindowManager
    {
        /// <summary>
        /// These list managers ignore the login and differ only by their title.
        /// </summary>
        public B2BCustomerListWindowManager(LoginView login, object[] objects) : base("Companies", objects) { }
    }

    public class CatalogListWindowManager : ListWindowManager
    {
        public CatalogListWindowManager(LoginView login, object[] objects) : base("Catalogs", objects) { }
    }

    public class ConsumerCategoryListWindowManager : ListWindowManager
    {
        public ConsumerCategoryListWindowManager(LoginView login, object[] objects) : base("Consumer categories", objects) { }
    }

    public class PriceCategoryListWindowManager : ListWindowManager
    {
        public PriceCategoryListWindowManager(LoginView login, object[] objects) : base("Price categories", objects) { }
    }

    public class ProductCategoryListWindowManager : ListWindowManager
    {
        public ProductCategoryListWindowManager(LoginView login, object[] objects) : base("Product categories", objects) { }
    }

    public class ProductListWindowManager : ListWindowManager
    {
        public ProductListWindowManager(LoginView login, object[] objects) : base("Products", objects) { }
    }

    public class ValidityCategoryListWindowManager : ListWindowManager
    {
        public ValidityCategoryListWindowManager(LoginView login, object[] objects) : base("Validity categories", objects) { }
    }

    /// <summary>The pads limited to some ids (null: all of them).</summary>
    internal static class Limited
    {
        internal static BaseView[] To(BaseView[] views, string[] ids)
        {
            // Example: ids [A, C] over views A, B, C keep A and C in their original order. Null
            // ids keep all views, an empty array keeps none, and null views give an empty array;
            // each view is compared against the ids one by one.
            return (views ?? new BaseView[0]).Where(v => ids == null || ids.Contains(v.Id)).ToArray();
        }
    }

    public class LimitedB2BCustomerObjectPadWindowManager : ObjectPadWindowManager
    {
        public LimitedB2BCustomerObjectPadWindowManager(LoginView login, string[] ids)
            : base("Companies", Limited.To(B2BCustomerServiceManager.MyInstance.GetB2BCustomers(null, null, null, null), ids)) { }
    }

    public class LimitedCatalogObjectPadWindowManager : ObjectPadWindowManager
    {
        public LimitedCatalogObjectPadWindowManager(LoginView login, string[] ids)
            : base("Catalogs", Limited.To(ProductOperationServiceManager.MyInstance.GetCatalogs(null, null, null, null), ids)) { }
    }

    public class LimitedPriceCategoryObjectPadWindowManager : ObjectPadWindowManager
    {
        public LimitedPriceCategoryObjectPadWindowManager(LoginView login, string[] ids)
            : base("Price categories", Limited.To(ProductOperationServiceManager.MyInstance.GetPriceCategories(null, null, null, null), ids)) { }
    }

    public class LimitedProductObjectPadWindowManager : ObjectPadWindowManager
    {
        public LimitedProductObjectPadWindowManager(LoginView login, string[] ids)
            : base("Products", Limited.To(ProductOperationServiceManager.MyInstance.GetProducts(null, null, null, null), ids)) { }
    }

    /// <summary>The display preferences: the catalogs to prefer.</summary>
    public class PreferenceObjectPadWindowManager : ObjectPadWindowManager
    {
        public PreferenceObjectPadWindowManager(LoginView login)
            : base("Preferences", ProductOperationServiceManager.MyInstance.GetCatalogs(null, null, null, null)) { }
    }
}
