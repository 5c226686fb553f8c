/*
 * Gives the base bin picker three expressions that select the bin, allocated stock and free stock
 * under StockLocation of a StockTransferDTO row. It also gives it the source-side warehouse picker
 * and the transfers API it works with. Nothing else is set here.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses.Location
{
    /// <summary>
    /// Bin picker for the source side of a transfer; the expressions point at the stock location
    /// bin columns of the row.
    /// </summary>
    public class LocationBin : Bin
    {
        /// <summary>
        /// Typed as the base Warehouse, but the constructor only accepts a LocationWarehouse, so
        /// the base always gets the source-side warehouse picker.
        /// </summary>
        private readonly Warehouse _locationWarehouseBrowse;
        private readonly IStockTransfersAPI _stockTransfersAPI;

        public LocationBin(
            LocationWarehouse locationWarehouseBrowse,
            IStockTransfersAPI stockTransfersAPI,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            _locationWarehouseBrowse = locationWarehouseBrowse ?? throw new ArgumentNullException(nameof(locationWarehouseBrowse));
            _stockTransfersAPI = stockTransfersAPI ?? throw new ArgumentNullException(nameof(stockTransfersAPI));
        }

        /// <summary>
        /// All three paths go through StockLocation.BinDTO, the same bin columns LocationWarehouse
        /// clears.
        /// </summary>
        protected override Expression<Func<StockTransferDTO, object>> GetBin => dto => dto.StockLocation.BinDTO.Bin;
        protected override Expression<Func<StockTransferDTO, object>> GetAllocatedStock => dto => dto.StockLocation.BinDTO.Allocated;
        protected override Expression<Func<StockTransferDTO, object>> GetFreeStock => dto => dto.StockLocation.BinDTO.FreeStock;
        protected override Warehouse WarehouseBrowse => _locationWarehouseBrowse;
        protected override IStockTransfersAPI StockTransfersAPI => _stockTransfersAPI;
    }
}
