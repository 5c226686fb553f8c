/*
 * Binds the shared Bin browse to the destination side of a transfer. Its expressions point at
 * TransferredTo.BinDTO, so a chosen bin and its allocated and free quantities land in the
 * destination columns, and it uses the TransferredTo warehouse browse.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses.TransferredTo
{
    public class TransferredToBin : Bin
    {
        private readonly Warehouse _transferredToWarehouseBrowse;
        private readonly IStockTransfersAPI _stockTransfersAPI;

        public TransferredToBin(
            TransferredToWarehouse transferredToWarehouseBrowse,
            IStockTransfersAPI stockTransfersAPI,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            // Both dependencies are checked here, so the WarehouseBrowse and StockTransfersAPI
            // overrides never return null.
            _transferredToWarehouseBrowse = transferredToWarehouseBrowse ?? throw new ArgumentNullException(nameof(transferredToWarehouseBrowse));
            _stockTransfersAPI = stockTransfersAPI ?? throw new ArgumentNullException(nameof(stockTransfersAPI));
        }

        /// <summary>
        /// Each expression names the sheet cell that the base class reads from or writes to.
        /// </summary>
        protected override Expression<Func<StockTransferDTO, object>> GetBin => dto => dto.TransferredTo.BinDTO.Bin;
        protected override Expression<Func<StockTransferDTO, object>> GetAllocatedStock => dto => dto.TransferredTo.BinDTO.Allocated;
        protected override Expression<Func<StockTransferDTO, object>> GetFreeStock => dto => dto.TransferredTo.BinDTO.FreeStock;
        protected override Warehouse WarehouseBrowse => _transferredToWarehouseBrowse;
        protected override IStockTransfersAPI StockTransfersAPI => _stockTransfersAPI;
    }
}
