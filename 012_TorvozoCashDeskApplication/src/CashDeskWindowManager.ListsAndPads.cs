/*
 * Turns an action-pad action into data and a screen for the cash desk. GetObjectsArray resolves an
 * ActionInfoView into an array of views. When the action carries reference ids it fetches just
 * those records; otherwise it asks the services for the whole list, and every service call gets
 * the current context's login, shift, transaction and product operation. ShowList puts that array
 * into a modal list window for Edit actions and, when the user confirms, clears the transaction,
 * makes the chosen record current and remembers its id for the next opening. ShowActionPad tidies
 * the reference ids of Show actions, fetches the same array and passes it to HelperClass to build
 * the big-size action pad, holding the wait cursor while it works.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace Torvozo.CashDeskApplication
{
  internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
  {
    /// <summary>
    /// Returns the views an action works on, or null when the service returns null or the action
    /// has no case. The two switches split on whether reference ids are present. With ids,
    /// customers, catalogs and products are resolved through GetObjectsFromIds, while categories
    /// are loaded in full and narrowed here. Without ids, each action maps straight to a list call,
    /// and only price categories get extra filtering.
    /// </summary>
    private Torvozo.Services.BaseView[] GetObjectsArray(Torvozo.Services.ActionInfoView actionInfo)
    {
      // A null array and an empty array both lead to the full-list switch below, so an empty id
      // array is not read as "nothing selected". For example, EditCatalog with ReferenceIds = new
      // string[0] returns every catalog from GetCatalogs.
      if ((actionInfo.ReferenceIds != null) && (actionInfo.ReferenceIds.Length > 0))
      {
        // These four locals describe a lookup for GetObjectsFromIds: the service instance, the
        // name of its fetch method, the name of its validation method and the validation
        // arguments. The category cases return directly and never set them.
        object obj = null;
        string methodName = null;
        string validationMethodName = null;
        object[] validationMethodParameters = null;
        switch (actionInfo.Action)
        {
          case Torvozo.Services.ActionPadActionEnum.EditB2CCustomer:
          case Torvozo.Services.ActionPadActionEnum.ShowB2CCustomer:
            obj = Torvozo.CashDeskServices.B2CCustomerServiceManager.MyInstance;
            methodName = "GetB2CCustomer";
            validationMethodName = "ValidateB2CCustomer";
            // The validation arguments are the four context values, in the same order the list
            // calls below pass them to the services.
            validationMethodParameters = new object[]
            {
              (object) this._currentContext.Login,
              (object) this._currentContext.Shift,
              (object) this._currentContext.Transaction,
              (object) this._currentContext.ProductOperation
            };
            break;
          case Torvozo.Services.ActionPadActionEnum.EditB2BCustomer:
          case Torvozo.Services.ActionPadActionEnum.ShowB2BCustomer:
            obj = (object) Torvozo.CashDeskServices.B2BCustomerServiceManager.MyInstance;
            methodName = "GetB2BCustomer";
            validationMethodName = "ValidateB2BCustomer";
            validationMethodParameters = new object[]
            {
              (object) this._currentContext.Login,
              (object) this._currentContext.Shift,
              (object) this._currentContext.Transaction,
              (object) this._currentContext.ProductOperation
            };
            break;
          case Torvozo.Services.ActionPadActionEnum.EditCatalog:
          case Torvozo.Services.ActionPadActionEnum.ShowCatalog:
            obj = (object) Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance;
            methodName = "GetCatalog";
            validationMethodName = "ValidateCatalog";
            validationMethodParameters = new object[]
            {
              (object) this._currentContext.Login,
              (object) this._currentContext.Shift,
              (object) this._currentContext.Transaction,
              (object) this._currentContext.ProductOperation
            };
            break;
          case Torvozo.Services.ActionPadActionEnum.EditPriceCategory:
          case Torvozo.Services.ActionPadActionEnum.ShowPriceCategory:
            // Price categories are not fetched one id at a time. The whole list is loaded and then
            // narrowed to the requested ids in the loops below.
            Torvozo.CashDeskServices.PriceCategoryView[] priceCategories = Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetPriceCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
            // A null list from the service is passed on as null. This differs from an empty array,
            // which means the list came back but none of the requested ids matched.
            if (priceCategories == null)
              return (Torvozo.Services.BaseView[]) null;
            List<Torvozo.CashDeskServices.PriceCategoryView> priceCategoryViewList = new List<Torvozo.CashDeskServices.PriceCategoryView>();
            // The outer loop walks the service result, so the output keeps the service order, not
            // the order of the ids. The break after a match adds each category at most once, even
            // when its id is repeated. Example: categories A, B, C and ids C, A, C, X give [A, C],
            // and the unknown X is dropped silently.
            foreach (Torvozo.CashDeskServices.PriceCategoryView priceCategoryView in priceCategories)
            {
              foreach (string referenceId in actionInfo.ReferenceIds)
              {
                if (((Torvozo.Services.BaseView) priceCategoryView).Id == referenceId)
                {
                  priceCategoryViewList.Add(priceCategoryView);
                  break;
                }
              }
            }
            return (Torvozo.Services.BaseView[]) priceCategoryViewList.ToArray();
          case Torvozo.Services.ActionPadActionEnum.EditProductCategory:
          case Torvozo.Services.ActionPadActionEnum.ShowProductCategory:
            // Product categories use the same scheme as price categories: load the full list, keep
            // the entries whose Id is among the reference ids in service order, and return null
            // only when the service returns null.
            Torvozo.CashDeskServices.ProductCategoryView[] productCategories = Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProductCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
            if (productCategories == null)
              return (Torvozo.Services.BaseView[]) null;
            List<Torvozo.CashDeskServices.ProductCategoryView> productCategoryViewList = new List<Torvozo.CashDeskServices.ProductCategoryView>();
            foreach (Torvozo.CashDeskServices.ProductCategoryView productCategoryView in productCategories)
            {
              foreach (string referenceId in actionInfo.ReferenceIds)
              {
                if (((Torvozo.Services.BaseView) productCategoryView).Id == referenceId)
                {
                  productCategoryViewList.Add(productCategoryView);
                  break;
                }
              }
            }
            return (Torvozo.Services.BaseView[]) productCategoryViewList.ToArray();
          case Torvozo.Services.ActionPadActionEnum.EditConsumerCategory:
          case Torvozo.Services.ActionPadActionEnum.ShowConsumerCategory:
            // Consumer categories follow the same load-then-narrow scheme, with the same ordering
            // and duplicate rules as the price category case above.
            Torvozo.CashDeskServices.ConsumerCategoryView[] consumerCategories = Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetConsumerCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
            if (consumerCategories == null)
              return (Torvozo.Services.BaseView[]) null;
            List<Torvozo.CashDeskServices.ConsumerCategoryView> consumerCategoryViewList = new List<Torvozo.CashDeskServices.ConsumerCategoryView>();
            foreach (Torvozo.CashDeskServices.ConsumerCategoryView consumerCategoryView in consumerCategories)
            {
              foreach (string referenceId in actionInfo.ReferenceIds)
              {
                if (((Torvozo.Services.BaseView) consumerCategoryView).Id == referenceId)
                {
                  consumerCategoryViewList.Add(consumerCategoryView);
                  break;
                }
              }
            }
            return (Torvozo.Services.BaseView[]) consumerCategoryViewList.ToArray();
          case Torvozo.Services.ActionPadActionEnum.EditValidityCategory:
          case Torvozo.Services.ActionPadActionEnum.ShowValidityCategory:
            // Validity categories follow the same load-then-narrow scheme. An empty result array
            // here means no requested id was found in the service list.
            Torvozo.CashDeskServices.ValidityCategoryView[] validityCategories = Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetValidityCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
            if (validityCategories == null)
              return (Torvozo.Services.BaseView[]) null;
            List<Torvozo.CashDeskServices.ValidityCategoryView> validityCategoryViewList = new List<Torvozo.CashDeskServices.ValidityCategoryView>();
            foreach (Torvozo.CashDeskServices.ValidityCategoryView validityCategoryView in validityCategories)
            {
              foreach (string referenceId in actionInfo.ReferenceIds)
              {
                if (((Torvozo.Services.BaseView) validityCategoryView).Id == referenceId)
                {
                  validityCategoryViewList.Add(validityCategoryView);
                  break;
                }
              }
            }
            return (Torvozo.Services.BaseView[]) validityCategoryViewList.ToArray();
          // When ids are given, bundles, custom items and taxable value items use the same product
          // fetch and validation method names as plain products. No type filter is applied on this
          // path.
          case Torvozo.Services.ActionPadActionEnum.EditProduct:
          case Torvozo.Services.ActionPadActionEnum.ShowProduct:
          case Torvozo.Services.ActionPadActionEnum.EditBundle:
          case Torvozo.Services.ActionPadActionEnum.ShowBundle:
          case Torvozo.Services.ActionPadActionEnum.EditCustomItem:
          case Torvozo.Services.ActionPadActionEnum.ShowCustomItem:
          case Torvozo.Services.ActionPadActionEnum.EditTaxableValueItem:
          case Torvozo.Services.ActionPadActionEnum.ShowTaxableValueItem:
            obj = (object) Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance;
            methodName = "GetProduct";
            validationMethodName = "ValidateProduct";
            validationMethodParameters = new object[]
            {
              (object) this._currentContext.Login,
              (object) this._currentContext.Shift,
              (object) this._currentContext.Transaction,
              (object) this._currentContext.ProductOperation
            };
            break;
        }
        // The id array is passed on unchanged, together with the service instance, the method
        // names and the four context values chosen above.
        return this.GetObjectsFromIds(actionInfo.ReferenceIds, obj, methodName, validationMethodName, validationMethodParameters);
      }
      // With no reference ids, each action returns the full list from its service, cast to the
      // common BaseView array type.
      switch (actionInfo.Action)
      {
        case Torvozo.Services.ActionPadActionEnum.EditB2CCustomer:
        case Torvozo.Services.ActionPadActionEnum.ShowB2CCustomer:
          return (Torvozo.Services.BaseView[]) Torvozo.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomers(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
        case Torvozo.Services.ActionPadActionEnum.EditB2BCustomer:
        case Torvozo.Services.ActionPadActionEnum.ShowB2BCustomer:
          return (Torvozo.Services.BaseView[]) Torvozo.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomers(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
        case Torvozo.Services.ActionPadActionEnum.EditCatalog:
        case Torvozo.Services.ActionPadActionEnum.ShowCatalog:
          return (Torvozo.Services.BaseView[]) Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetCatalogs(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
        case Torvozo.Services.ActionPadActionEnum.EditPriceCategory:
        case Torvozo.Services.ActionPadActionEnum.ShowPriceCategory:
          // Only price categories are filtered on this path. Null entries and entries with Enabled
          // false are dropped, while product, consumer and validity categories are returned
          // exactly as the service gives them. Example: [P1 enabled, null, P2 disabled] becomes
          // [P1]. A null list skips the filter and is returned as null.
          Torvozo.CashDeskServices.PriceCategoryView[] priceCategories1 = Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetPriceCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
          if (priceCategories1 != null)
          {
            // The list is sized to the full service array, because the result can be at most that
            // long.
            List<Torvozo.CashDeskServices.PriceCategoryView> priceCategoryViewList = new List<Torvozo.CashDeskServices.PriceCategoryView>(priceCategories1.Length);
            foreach (Torvozo.CashDeskServices.PriceCategoryView priceCategoryView in priceCategories1)
            {
              if (priceCategoryView != null && priceCategoryView.Enabled)
                priceCategoryViewList.Add(priceCategoryView);
            }
            priceCategories1 = priceCategoryViewList.ToArray();
          }
          return (Torvozo.Services.BaseView[]) priceCategories1;
        case Torvozo.Services.ActionPadActionEnum.EditProductCategory:
        case Torvozo.Services.ActionPadActionEnum.ShowProductCategory:
          return (Torvozo.Services.BaseView[]) Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProductCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
        case Torvozo.Services.ActionPadActionEnum.EditConsumerCategory:
        case Torvozo.Services.ActionPadActionEnum.ShowConsumerCategory:
          return (Torvozo.Services.BaseView[]) Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetConsumerCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
        case Torvozo.Services.ActionPadActionEnum.EditValidityCategory:
        case Torvozo.Services.ActionPadActionEnum.ShowValidityCategory:
          return (Torvozo.Services.BaseView[]) Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetValidityCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
        case Torvozo.Services.ActionPadActionEnum.EditProduct:
        case Torvozo.Services.ActionPadActionEnum.ShowProduct:
          return (Torvozo.Services.BaseView[]) Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProducts(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation);
        // Category products and the three special product kinds all go through
        // GetProductsFromCategories. They differ only in the type filter chosen below.
        case Torvozo.Services.ActionPadActionEnum.EditCategoryProducts:
        case Torvozo.Services.ActionPadActionEnum.ShowCategoryProducts:
        case Torvozo.Services.ActionPadActionEnum.EditBundle:
        case Torvozo.Services.ActionPadActionEnum.ShowBundle:
        case Torvozo.Services.ActionPadActionEnum.EditCustomItem:
        case Torvozo.Services.ActionPadActionEnum.ShowCustomItem:
        case Torvozo.Services.ActionPadActionEnum.EditTaxableValueItem:
        case Torvozo.Services.ActionPadActionEnum.ShowTaxableValueItem:
          // None is kept for EditCategoryProducts and ShowCategoryProducts, because the inner
          // switch has no case for them.
          Torvozo.CashDeskServices.ProductTypeFilterEnum filter = Torvozo.CashDeskServices.ProductTypeFilterEnum.None;
          switch (actionInfo.Action)
          {
            case Torvozo.Services.ActionPadActionEnum.EditBundle:
            case Torvozo.Services.ActionPadActionEnum.ShowBundle:
              filter = Torvozo.CashDeskServices.ProductTypeFilterEnum.Bundle;
              break;
            case Torvozo.Services.ActionPadActionEnum.EditCustomItem:
            case Torvozo.Services.ActionPadActionEnum.ShowCustomItem:
              filter = Torvozo.CashDeskServices.ProductTypeFilterEnum.CustomItem;
              break;
            case Torvozo.Services.ActionPadActionEnum.EditTaxableValueItem:
            case Torvozo.Services.ActionPadActionEnum.ShowTaxableValueItem:
              filter = Torvozo.CashDeskServices.ProductTypeFilterEnum.TaxableValueItem;
              break;
          }
          // The filter is the only extra argument compared with the other list calls. The context
          // values are passed in the same order.
          return (Torvozo.Services.BaseView[]) Torvozo.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProductsFromCategories(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, this._currentContext.ProductOperation, filter);
        // Any action not listed, including the menu actions and None, gets null instead of an
        // empty array.
        default:
          return (Torvozo.Services.BaseView[]) null;
      }
    }

    /// <summary>
    /// Opens the list window that matches an Edit action and applies the user's choice. It loads
    /// the data, builds a typed list window manager, preselects the last chosen record, raises
    /// OnSecondaryWindowRequired, and on OK makes the selection current and stores its id. Show
    /// actions build no manager, so for them only the data load and cursor changes take place.
    /// </summary>
    private void ShowList(Torvozo.Services.ActionInfoView actionInfo)
    {
      this.Cursor = Cursors.WaitCursor;
      // The data is fetched before the action is checked. For actions without a window case below,
      // the fetched array is simply dropped.
      Torvozo.Services.BaseView[] baseViewArray = this.GetObjectsArray(actionInfo);
      // Stays null unless one of the Edit cases below matches. A null value skips the whole window
      // block.
      Torvozo.PresentationLayer.IListWindowManager secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) null;
      switch (actionInfo.Action)
      {
        case Torvozo.Services.ActionPadActionEnum.EditB2CCustomer:
          // ConvertArray retypes the BaseView array into the view type that each list manager
          // expects. The B2C list manager comes from CRMApplication and gets the services login
          // cast to LoginView. The others come from ConfiguratorApplication.
          secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) new Torvozo.CRMApplication.B2CCustomerListWindowManager((Torvozo.Services.LoginView) this._currentContext.Login.GetServicesLogin(), (object[]) HelperClass.ConvertArray<Torvozo.CashDeskServices.B2CCustomerView>.FromArray(baseViewArray));
          break;
        case Torvozo.Services.ActionPadActionEnum.EditB2BCustomer:
          secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) new Torvozo.ConfiguratorApplication.B2BCustomerListWindowManager(this._currentContext.Login.GetServicesLogin(), (object[]) HelperClass.ConvertArray<Torvozo.CashDeskServices.B2BCustomerView>.FromArray(baseViewArray));
          break;
        case Torvozo.Services.ActionPadActionEnum.EditCatalog:
          secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) new Torvozo.ConfiguratorApplication.CatalogListWindowManager(this._currentContext.Login.GetServicesLogin(), (object[]) HelperClass.ConvertArray<Torvozo.CashDeskServices.CatalogView>.FromArray(baseViewArray));
          break;
        case Torvozo.Services.ActionPadActionEnum.EditPriceCategory:
          secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) new Torvozo.ConfiguratorApplication.PriceCategoryListWindowManager(this._currentContext.Login.GetServicesLogin(), (object[]) HelperClass.ConvertArray<Torvozo.CashDeskServices.PriceCategoryView>.FromArray(baseViewArray));
          break;
        case Torvozo.Services.ActionPadActionEnum.EditProductCategory:
          secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) new Torvozo.ConfiguratorApplication.ProductCategoryListWindowManager(this._currentContext.Login.GetServicesLogin(), (object[]) HelperClass.ConvertArray<Torvozo.CashDeskServices.ProductCategoryView>.FromArray(baseViewArray));
          break;
        case Torvozo.Services.ActionPadActionEnum.EditConsumerCategory:
          secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) new Torvozo.ConfiguratorApplication.ConsumerCategoryListWindowManager(this._currentContext.Login.GetServicesLogin(), (object[]) HelperClass.ConvertArray<Torvozo.CashDeskServices.ConsumerCategoryView>.FromArray(baseViewArray));
          break;
        case Torvozo.Services.ActionPadActionEnum.EditValidityCategory:
          secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) new Torvozo.ConfiguratorApplication.ValidityCategoryListWindowManager(this._currentContext.Login.GetServicesLogin(), (object[]) HelperClass.ConvertArray<Torvozo.CashDeskServices.ValidityCategoryView>.FromArray(baseViewArray));
          break;
        case Torvozo.Services.ActionPadActionEnum.EditProduct:
        case Torvozo.Services.ActionPadActionEnum.EditCategoryProducts:
        case Torvozo.Services.ActionPadActionEnum.EditBundle:
        case Torvozo.Services.ActionPadActionEnum.EditCustomItem:
        case Torvozo.Services.ActionPadActionEnum.EditTaxableValueItem:
          // Every product-like edit shares the product list window, whether the data came from
          // GetProducts or from GetProductsFromCategories with a filter.
          secondaryWindowManager = (Torvozo.PresentationLayer.IListWindowManager) new Torvozo.ConfiguratorApplication.ProductListWindowManager(this._currentContext.Login.GetServicesLogin(), (object[]) HelperClass.ConvertArray<Torvozo.CashDeskServices.ProductView>.FromArray(baseViewArray));
          break;
      }
      if (secondaryWindowManager != null)
      {
        // The last selected id is kept per action, and the confirm branch below writes it. It lets
        // the list open on the record chosen the previous time.
        string lastSelectedId = this.GetLastSelectedId(actionInfo);
        // Preselection happens only when an id has been stored and the manager exposes a non-null
        // object array.
        if (lastSelectedId != null && secondaryWindowManager != null && secondaryWindowManager.Objects != null)
        {
          object obj = (object) null;
          // Each object is tested against the eight view types, and the first one whose Id equals
          // the stored id is selected. Because obj starts as null, a stored id that is no longer
          // in the list sets SelectedObject to null.
          for (int index = 0; index < secondaryWindowManager.Objects.GetLength(0); ++index)
          {
            if ((secondaryWindowManager.Objects[index] is Torvozo.CashDeskServices.B2BCustomerView && ((Torvozo.Services.BaseView) (Torvozo.CashDeskServices.B2BCustomerView) secondaryWindowManager.Objects[index]).Id == lastSelectedId || secondaryWindowManager.Objects[index] is Torvozo.CashDeskServices.B2CCustomerView && ((Torvozo.Services.BaseView) (Torvozo.CashDeskServices.B2CCustomerView) secondaryWindowManager.Objects[index]).Id == lastSelectedId) || (secondaryWindowManager.Objects[index] is Torvozo.CashDeskServices.CatalogView && ((Torvozo.Services.BaseView) (Torvozo.CashDeskServices.CatalogView) secondaryWindowManager.Objects[index]).Id == lastSelectedId || secondaryWindowManager.Objects[index] is Torvozo.CashDeskServices.PriceCategoryView && ((Torvozo.Services.BaseView) (Torvozo.CashDeskServices.PriceCategoryView) secondaryWindowManager.Objects[index]).Id == lastSelectedId) || (secondaryWindowManager.Objects[index] is Torvozo.CashDeskServices.ProductCategoryView && ((Torvozo.Services.BaseView) (Torvozo.CashDeskServices.ProductCategoryView) secondaryWindowManager.Objects[index]).Id == lastSelectedId || secondaryWindowManager.Objects[index] is Torvozo.CashDeskServices.ConsumerCategoryView && ((Torvozo.Services.BaseView) (Torvozo.CashDeskServices.ConsumerCategoryView) secondaryWindowManager.Objects[index]).Id == lastSelectedId) || (secondaryWindowManager.Objects[index] is Torvozo.CashDeskServices.ValidityCategoryView && ((Torvozo.Services.BaseView) (Torvozo.CashDeskServices.ValidityCategoryView) secondaryWindowManager.Objects[index]).Id == lastSelectedId || secondaryWindowManager.Objects[index] is Torvozo.CashDeskServices.ProductView && ((Torvozo.Services.BaseView) (Torvozo.CashDeskServices.ProductView) secondaryWindowManager.Objects[index]).Id == lastSelectedId))
            {
              obj = secondaryWindowManager.Objects[index];
              break;
            }
          }
          secondaryWindowManager.SelectedObject = obj;
        }
        // DialogResult and SelectedObject are read right after this call. They therefore reflect
        // whatever state the window manager holds once the event handlers return.
        this.OnSecondaryWindowRequired(new TorvoZo.Windows.Forms.SecondaryWindowEventArgs((TorvoZo.Windows.Forms.ISecondaryWindowManager) secondaryWindowManager, (Control) null));
        // The wait cursor is set again for the context updates that follow the window.
        this.Cursor = Cursors.WaitCursor;
        if (secondaryWindowManager.DialogResult == DialogResult.OK)
        {
          // A confirmed choice always clears the transaction before SetCurrent runs, so the new
          // record is applied to an empty transaction. Any other dialog result leaves the
          // transaction and the stored id untouched.
          this.ClearTransaction();
          switch (actionInfo.Action)
          {
            case Torvozo.Services.ActionPadActionEnum.EditB2CCustomer:
              this.SetCurrent((Torvozo.CashDeskServices.B2CCustomerView) secondaryWindowManager.SelectedObject);
              // The stored id is read back from the product operation after SetCurrent, not from
              // the selected object. It therefore records what SetCurrent left in the context, and
              // swapping these two lines would store the previous id.
              this.SetLastSelectedId(actionInfo, this._currentContext.ProductOperation.B2CCustomerId);
              break;
            case Torvozo.Services.ActionPadActionEnum.EditB2BCustomer:
              this.SetCurrent((Torvozo.CashDeskServices.B2BCustomerView) secondaryWindowManager.SelectedObject, this._currentContext, true);
              // The B2B id comes from the _b2bCustomer field after SetCurrent. If that field is
              // null, an empty string is stored instead.
              this.SetLastSelectedId(actionInfo, this._b2bCustomer != null ? ((Torvozo.Services.BaseView) this._b2bCustomer).Id : string.Empty);
              break;
            case Torvozo.Services.ActionPadActionEnum.EditCatalog:
              this.SetCurrent((Torvozo.CashDeskServices.CatalogView) secondaryWindowManager.SelectedObject, true);
              this.SetLastSelectedId(actionInfo, this._currentContext.ProductOperation.CatalogId);
              break;
            case Torvozo.Services.ActionPadActionEnum.EditPriceCategory:
              this.SetCurrent((Torvozo.CashDeskServices.PriceCategoryView) secondaryWindowManager.SelectedObject, true);
              this.SetLastSelectedId(actionInfo, this._currentContext.ProductOperation.PriceCategoryId);
              break;
            case Torvozo.Services.ActionPadActionEnum.EditProductCategory:
              this.SetCurrent((Torvozo.CashDeskServices.ProductCategoryView) secondaryWindowManager.SelectedObject, true);
              this.SetLastSelectedId(actionInfo, this._currentContext.ProductOperation.ProductCategoryId);
              break;
            case Torvozo.Services.ActionPadActionEnum.EditConsumerCategory:
              this.SetCurrent((Torvozo.CashDeskServices.ConsumerCategoryView) secondaryWindowManager.SelectedObject, true);
              this.SetLastSelectedId(actionInfo, this._currentContext.ProductOperation.ConsumerCategoryId);
              break;
            case Torvozo.Services.ActionPadActionEnum.EditValidityCategory:
              this.SetCurrent((Torvozo.CashDeskServices.ValidityCategoryView) secondaryWindowManager.SelectedObject, true);
              this.SetLastSelectedId(actionInfo, this._currentContext.ProductOperation.ValidityCategoryId);
              break;
            case Torvozo.Services.ActionPadActionEnum.EditProduct:
            case Torvozo.Services.ActionPadActionEnum.EditCategoryProducts:
            case Torvozo.Services.ActionPadActionEnum.EditBundle:
            case Torvozo.Services.ActionPadActionEnum.EditCustomItem:
            case Torvozo.Services.ActionPadActionEnum.EditTaxableValueItem:
              this.SetCurrent((Torvozo.CashDeskServices.ProductView) secondaryWindowManager.SelectedObject);
              // All product-like edits record ProductId under their own action, so each action
              // keeps its own last choice.
              this.SetLastSelectedId(actionInfo, this._currentContext.ProductOperation.ProductId);
              break;
          }
        }
        // The manager is disposed whether the user confirmed or cancelled, but only when one was
        // created above.
        secondaryWindowManager.Dispose();
      }
      this.Cursor = Cursors.Default;
    }

    /// <summary>
    /// Builds the big-size action pad for a Show action. It maps the action to its menu action,
    /// adjusts the reference ids, loads the objects through GetObjectsArray and hands them to
    /// HelperClass.ComputesActionPad with CashDeskPad as the target. Actions with no menu mapping
    /// change only the cursor.
    /// </summary>
    private void ShowActionPad(Torvozo.Services.ActionInfoView actionInfo)
    {
      this.Cursor = Cursors.WaitCursor;
      // None marks an action with no mapping. The check before building the pad depends on it, so
      // for such actions nothing is fetched or drawn.
      Torvozo.Services.ActionPadActionEnum menuActionPadAction = Torvozo.Services.ActionPadActionEnum.None;
      switch (actionInfo.Action)
      {
        case Torvozo.Services.ActionPadActionEnum.ShowB2CCustomer:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowB2CCustomerMenu;
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowB2BCustomer:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowB2BCustomerMenu;
          // For B2B customers, "$NONE$" entries are removed only when the Mandatory right lookup
          // returns a non-null result with Value true. Otherwise the ids are kept as they are.
          if (actionInfo.ReferenceIds != null)
          {
            Torvozo.Services.ValidationView b2bCustomerRight = Torvozo.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomerRight(this._currentContext.Login, this._currentContext.Shift, this._currentContext.Transaction, Torvozo.CashDeskServices.B2BCustomerFunctionEnum.Mandatory);
            if (b2bCustomerRight != null && b2bCustomerRight.Value)
            {
              List<string> stringList = new List<string>((IEnumerable<string>) actionInfo.ReferenceIds);
              // Contains followed by Remove drops one occurrence per pass, so the loop removes
              // every "$NONE$" entry. Example: ["$NONE$", "12", "$NONE$"] becomes ["12"]. If only
              // "$NONE$" entries were present, the array ends up empty and GetObjectsArray then
              // returns the full list.
              while (stringList.Contains("$NONE$"))
                stringList.Remove("$NONE$");
              actionInfo.ReferenceIds = stringList.ToArray();
            }
          }
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowCatalog:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowCatalogMenu;
          // Catalogs, categories and products strip "$NONE$" entries without any rights check.
          // ShowB2CCustomer has no such step, so its ids are passed on unchanged.
          if (actionInfo.ReferenceIds != null)
          {
            List<string> stringList = new List<string>((IEnumerable<string>) actionInfo.ReferenceIds);
            while (stringList.Contains("$NONE$"))
              stringList.Remove("$NONE$");
            actionInfo.ReferenceIds = stringList.ToArray();
            break;
          }
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowPriceCategory:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowPriceCategoryMenu;
          if (actionInfo.ReferenceIds != null)
          {
            List<string> stringList = new List<string>((IEnumerable<string>) actionInfo.ReferenceIds);
            while (stringList.Contains("$NONE$"))
              stringList.Remove("$NONE$");
            actionInfo.ReferenceIds = stringList.ToArray();
            break;
          }
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowProductCategory:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowProductCategoryMenu;
          if (actionInfo.ReferenceIds != null)
          {
            List<string> stringList = new List<string>((IEnumerable<string>) actionInfo.ReferenceIds);
            while (stringList.Contains("$NONE$"))
              stringList.Remove("$NONE$");
            actionInfo.ReferenceIds = stringList.ToArray();
            break;
          }
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowConsumerCategory:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowConsumerCategoryMenu;
          if (actionInfo.ReferenceIds != null)
          {
            List<string> stringList = new List<string>((IEnumerable<string>) actionInfo.ReferenceIds);
            while (stringList.Contains("$NONE$"))
              stringList.Remove("$NONE$");
            actionInfo.ReferenceIds = stringList.ToArray();
            break;
          }
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowValidityCategory:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowValidityCategoryMenu;
          if (actionInfo.ReferenceIds != null)
          {
            List<string> stringList = new List<string>((IEnumerable<string>) actionInfo.ReferenceIds);
            while (stringList.Contains("$NONE$"))
              stringList.Remove("$NONE$");
            actionInfo.ReferenceIds = stringList.ToArray();
            break;
          }
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowProduct:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowProductMenu;
          if (actionInfo.ReferenceIds != null)
          {
            List<string> stringList = new List<string>((IEnumerable<string>) actionInfo.ReferenceIds);
            while (stringList.Contains("$NONE$"))
              stringList.Remove("$NONE$");
            actionInfo.ReferenceIds = stringList.ToArray();
            break;
          }
          break;
        // These actions clear the ids, so GetObjectsArray always takes the full-list path and
        // loads products from categories using the type filter for the action. All four share the
        // product menu.
        case Torvozo.Services.ActionPadActionEnum.ShowCategoryProducts:
        case Torvozo.Services.ActionPadActionEnum.ShowBundle:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowProductMenu;
          actionInfo.ReferenceIds = (string[]) null;
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowCustomItem:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowProductMenu;
          actionInfo.ReferenceIds = (string[]) null;
          break;
        case Torvozo.Services.ActionPadActionEnum.ShowTaxableValueItem:
          menuActionPadAction = Torvozo.Services.ActionPadActionEnum.ShowProductMenu;
          actionInfo.ReferenceIds = (string[]) null;
          break;
      }
      if (menuActionPadAction != Torvozo.Services.ActionPadActionEnum.None)
      {
        // actionInfo has already been changed above, so the stripped or cleared ids decide whether
        // the id path or the full-list path is used.
        Torvozo.Services.BaseView[] objectsArray = this.GetObjectsArray(actionInfo);
        // The login is null when there is no current context or login. The call also receives the
        // big-size pad type, the loaded objects, the menu action, CashDeskPad as the target pad
        // and a true flag.
        HelperClass.ComputesActionPad(this._currentContext != null && this._currentContext.Login != null ? (Torvozo.Services.LoginView) this._currentContext.Login.GetServicesLogin() : (Torvozo.Services.LoginView) null, HelperClass.ActionPadTypeToComputeEnum.BigSizeActionPad, objectsArray, menuActionPadAction, this.CashDeskPad, true);
      }
      // The default cursor is restored for mapped and unmapped actions alike.
      this.Cursor = Cursors.Default;
    }
  }
}
