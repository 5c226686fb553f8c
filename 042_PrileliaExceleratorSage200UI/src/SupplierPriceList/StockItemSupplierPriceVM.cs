/*
 * Holds a fixed copy of one StockItemSupplierDTO for a grid row. IsSelected is its only settable
 * property, and the delete view model counts rows by watching it.
 */
using System;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.Sage200.UI.SupplierPriceList
{
    public class StockItemSupplierPriceVM : BaseViewModel
    {
        private bool _isSelected;

        /// <summary>
        /// Values are copied once, so later changes to the DTO don't show. Nullable quantities and
        /// prices become 0 and a missing expiry becomes DateTime.MinValue, so a null ListPrice
        /// displays as 0, the same as a stored zero.
        /// </summary>
        public StockItemSupplierPriceVM(StockItemSupplierDTO stockItemSupplierDTO)
        {
            AccountName = stockItemSupplierDTO.AccountName;
            Supplier = stockItemSupplierDTO.Supplier;
            StockItemCode = stockItemSupplierDTO.StockItemCode;
            StockName = stockItemSupplierDTO.StockName;
            SupplierStockCode = stockItemSupplierDTO.SupplierStockCode;

            LeadTime = stockItemSupplierDTO.LeadTime ?? 0;
            UsualOrderQuantity = stockItemSupplierDTO.UsualOrderQuantity ?? 0;
            MinimumOrderQuantity = stockItemSupplierDTO.MinimumOrderQuantity ?? 0;

            ListPrice = stockItemSupplierDTO.ListPrice ?? 0;
            ListPriceExpiryDate = stockItemSupplierDTO.ListPriceExpiryDate ?? DateTime.MinValue;
            PriceSource = stockItemSupplierDTO.PriceSource;
            LastOrderPrice = stockItemSupplierDTO.LastOrderPrice ?? 0;

            LandedCost = stockItemSupplierDTO.PriceSource;
            LandedCostsPercentage = stockItemSupplierDTO.LandedCostsPercentage ?? 0;
            LandedCostsValue = stockItemSupplierDTO.LandedCostsValue ?? 0;
        }

        /// <summary>
        /// Setting this goes through SetPropertyValue, whose change notification the owning row
        /// collection relays to the recount in DeleteSupplierPriceListVM.
        /// </summary>
        public bool IsSelected
        {
            get => _isSelected;
            set => SetPropertyValue(value, ref _isSelected);
        }

        public string Supplier { get; }

        public string AccountName { get; }

        public string StockItemCode { get; }

        public string StockName { get; }

        public string SupplierStockCode { get; }

        public decimal LeadTime { get; }

        public decimal UsualOrderQuantity { get; }

        public decimal MinimumOrderQuantity { get; }

        public decimal ListPrice { get; }

        public DateTime ListPriceExpiryDate { get; }

        public string PriceSource { get; }

        public decimal LastOrderPrice { get; }

        public string LandedCost { get; }

        public decimal LandedCostsPercentage { get; }

        public decimal LandedCostsValue { get; }
    }
}
