/*
 * Points the base warehouse picker at the TransferredTo side of a StockTransferDTO, the
 * destination of the transfer. It gives the same set of expressions as LocationWarehouse: the
 * warehouse, the stock balance figures and the reorder, minimum and maximum levels, all under
 * TransferredTo. ClearRanges names the TransferredTo.BinDTO bin, allocated and free stock columns.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses.TransferredTo
{
    /// <summary>
    /// Warehouse picker for the destination side of a transfer; a new warehouse clears the
    /// destination bin columns of the row.
    /// </summary>
    public class TransferredToWarehouse : Warehouse
    {
        /// <summary>
        /// Holds no state of its own; both arguments pass straight to the base.
        /// </summary>
        public TransferredToWarehouse(IStockTransfersAPI stockTransfersAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(stockTransfersAPI, browseExceleratorBaseParams)
        {
        }

        public override Expression<Func<StockTransferDTO, object>> GetWarehouse() => dto => dto.TransferredTo.Warehouse;
        /// <summary>
        /// The four balance figures come from TransferredTo.StockBalanceDto, while the three levels
        /// below are read from TransferredTo directly.
        /// </summary>
        public override Expression<Func<StockTransferDTO, object>> GetOnOrder() => dto => dto.TransferredTo.StockBalanceDto.OnOrder;
        public override Expression<Func<StockTransferDTO, object>> GetFreeStock() => dto => dto.TransferredTo.StockBalanceDto.FreeStock;
        public override Expression<Func<StockTransferDTO, object>> GetAllocated() => dto => dto.TransferredTo.StockBalanceDto.Allocated;
        public override Expression<Func<StockTransferDTO, object>> GetTotalInStock() => dto => dto.TransferredTo.StockBalanceDto.TotalInStock;
        public override Expression<Func<StockTransferDTO, object>> GetReorderLevel() => dto => dto.TransferredTo.ReorderLevel;
        public override Expression<Func<StockTransferDTO, object>> GetMinimumLevel() => dto => dto.TransferredTo.MinimumLevel;
        public override Expression<Func<StockTransferDTO, object>> GetMaximumLevel() => dto => dto.TransferredTo.MaximumLevel;

        /// <summary>
        /// Only the destination bin columns are listed, so the source-side columns of the row are
        /// left as they are; a new array is built on each read.
        /// </summary>
        protected override Expression<Func<StockTransferDTO, object>>[] ClearRanges => new Expression<Func<StockTransferDTO, object>>[]
        {
            dto => dto.TransferredTo.BinDTO.Bin,
            dto => dto.TransferredTo.BinDTO.Allocated,
            dto => dto.TransferredTo.BinDTO.FreeStock
        };
    }
}
