using System;
using System.Linq;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    /// <summary>
    /// Finds the supplier of a price list and gives each of its lines the Sage line it is saved to:
    /// the supplier's existing line for the stock item (found by stock code, or by the supplier's
    /// stock code when the stock code is blank), or a new line for a stock item the supplier does
    /// not supply yet. A line whose stock item is unknown keeps no Sage line.
    /// </summary>
    public class PriceListSupplierValidator : DTOValidatorBase<SupplierPriceListDTO>
    {
        private readonly ISupplierPriceListSDAO _supplierPriceListSDAO;
        private readonly IStockSDAO _stockSDAO;

        public PriceListSupplierValidator(ISupplierPriceListSDAO supplierPriceListSDAO, IStockSDAO stockSDAO)
        {
            _supplierPriceListSDAO = supplierPriceListSDAO ?? throw new ArgumentNullException(nameof(supplierPriceListSDAO));
            _stockSDAO = stockSDAO ?? throw new ArgumentNullException(nameof(stockSDAO));
        }

        public override bool IsCritical => true;

        protected override bool InternalValidate(SupplierPriceListDTO objectToValidate)
        {
            var supplier = string.IsNullOrWhiteSpace(objectToValidate.AccountReference) ? null : _supplierPriceListSDAO.FindSupplier(objectToValidate.AccountReference.Trim());
            if (supplier == null)
            {
                AddMessage("PriceListSupplierValidator.InvalidSupplier", objectToValidate.AccountReference ?? string.Empty);
                return false;
            }

            objectToValidate.SageObject = supplier;
            var lines = _supplierPriceListSDAO.FindStockItemSupplier(supplier.Reference).Cast<StockItemSupplier>().ToList();
            foreach (StockItemSupplierDTO item in objectToValidate.StockItemSupplierList)
            {
                var line = string.IsNullOrWhiteSpace(item.StockItemCode)
                    ? lines.FirstOrDefault(l => !string.IsNullOrWhiteSpace(item.SupplierStockCode) && l.SupplierStockCode == item.SupplierStockCode.Trim())
                    : lines.FirstOrDefault(l => l.Item.Code == item.StockItemCode.Trim());
                if (line == null && !string.IsNullOrWhiteSpace(item.StockItemCode))
                {
                    var stockItem = _stockSDAO.GetStockItem(item.StockItemCode.Trim());
                    if (stockItem != null)
                    {
                        line = new StockItemSupplier { Supplier = supplier, Item = stockItem };
                    }
                }

                item.SageObject = line;
            }

            return true;
        }
    }
}
