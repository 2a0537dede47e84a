/*
 * Prices the operation held in the shared context from its product, and checks it through the
 * product service. The Product property fetches the product again from the service on every read,
 * using the context's login and the operation's product id. UpdateUnitPrice writes the unit price
 * and amount back onto the context's operation, so anything else holding that context sees the new
 * values.
 */
using Torvozo.CashDeskServices;
using Torvozo.Services;

namespace Torvozo.CashDeskApplication
{
    /// <summary>The price of the operation being built: the unit price of its product, times its quantity.</summary>
    public class CurrentProductOperationPriceCalculator
    {
        public enum PriceCalculationModeEnum { None, MainProduct, MainAndMandatoryProducts }

        private readonly Context _context;

        public CurrentProductOperationPriceCalculator(Context context)
        {
            _context = context;
        }

        /// <summary>
        /// Not cached: each access calls GetProduct again, so a changed ProductId is picked up on
        /// the next read.
        /// </summary>
        private ProductView Product
        {
            get { return ProductOperationServiceManager.MyInstance.GetProduct(_context.Login, _context.ProductOperation.ProductId); }
        }

        public ValidationView ValidateProducts()
        {
            return ProductOperationServiceManager.MyInstance.ValidateProduct(_context.Login, _context.Shift, _context.Transaction, _context.ProductOperation, Product);
        }

        public ValidationView UpdateUnitPrice(out PriceCalculationModeEnum priceCalculationMode, out decimal unitPrice, out decimal duePrice)
        {
            ProductView product = Product;
            // An unknown product gives mode None, a unit price of 0 and an amount of 0. A known
            // one priced 2.50 with quantity 4 gives MainProduct, 2.50 and 10.00.
            priceCalculationMode = product == null ? PriceCalculationModeEnum.None : PriceCalculationModeEnum.MainProduct;
            unitPrice = product == null ? 0 : product.Price;
            duePrice = unitPrice * _context.ProductOperation.Quantity;
            _context.ProductOperation.UnitPrice = unitPrice;
            _context.ProductOperation.Amount = duePrice;
            // The result is valid only when the product was found, and its message is empty in
            // that case.
            return new ValidationView(product != null, product == null ? "The product is unknown." : string.Empty);
        }
    }
}
