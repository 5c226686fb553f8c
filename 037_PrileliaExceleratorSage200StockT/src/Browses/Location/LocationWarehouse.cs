/*
 * Points the base warehouse picker at the StockLocation side of a StockTransferDTO. There is one
 * expression for the warehouse, one for each stock balance figure, and one each for the reorder,
 * minimum and maximum levels. ClearRanges lists the three StockLocation.BinDTO columns, which are
 * the bin, allocated and free stock.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses.Location
{
    /// <summary>
    /// Warehouse picker for the source side of a transfer; a new warehouse clears the source bin
    /// columns of the row.
    /// </summary>
    public class LocationWarehouse : Warehouse
    {
        /// <summary>
        /// Holds no state of its own; both arguments pass straight to the base.
        /// </summary>
        public LocationWarehouse(IStockTransfersAPI stockTransfersAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(stockTransfersAPI, browseExceleratorBaseParams)
        {
        }

        public override Expression<Func<StockTransferDTO, object>> GetWarehouse() => dto => dto.StockLocation.Warehouse;
        /// <summary>
        /// The four balance figures are read from StockLocation.StockBalanceDto, while the three
        /// levels below are read from StockLocation directly.
        /// </summary>
        public override Expression<Func<StockTransferDTO, object>> GetOnOrder() => dto => dto.StockLocation.StockBalanceDto.OnOrder;
        public override Expression<Func<StockTransferDTO, object>> GetFreeStock() => dto => dto.StockLocation.StockBalanceDto.FreeStock;
        public override Expression<Func<StockTransferDTO, object>> GetAllocated() => dto => dto.StockLocation.StockBalanceDto.Allocated;
        public override Expression<Func<StockTransferDTO, object>> GetTotalInStock() => dto => dto.StockLocation.StockBalanceDto.TotalInStock;
        public override Expression<Func<StockTransferDTO, object>> GetReorderLevel() => dto => dto.StockLocation.ReorderLevel;
        public override Expression<Func<StockTransferDTO, object>> GetMinimumLevel() => dto => dto.StockLocation.MinimumLevel;
        public override Expression<Func<StockTransferDTO, object>> GetMaximumLevel() => dto => dto.StockLocation.MaximumLevel;

        /// <summary>
        /// A new array is built on every read of the property.
        /// </summary>
        protected override Expression<Func<StockTransferDTO, object>>[] ClearRanges => new Expression<Func<StockTransferDTO, object>>[]
        {
            dto => dto.StockLocation.BinDTO.Bin,
            dto => dto.StockLocation.BinDTO.Allocated,
            dto => dto.StockLocation.BinDTO.FreeStock
        };
    }
}
