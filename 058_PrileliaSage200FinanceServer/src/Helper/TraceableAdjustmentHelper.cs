using System;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Finance.Server.Helper
{
    /// <summary>
    /// Lists the batch or serial numbers that a bin of a traceable item can give up, through a
    /// goods-out adjustment on a transfer that is built for the look-up and never posted.
    /// </summary>
    public class TraceableAdjustmentHelper : IDisposable
    {
        private LocationMovementTransfer _transfer;

        public TraceableGoodsOutAdjustment TraceableGoodsOutAdjustment => _transfer?.TraceableAdjustment;

        public void GetAvailableItems(StockItem stockItem, BinItem fromBinItem)
        {
            _transfer = new LocationMovementTransfer();
            // The look-up transfer has no quantity yet, so stock level warnings must not stop it.
            Application.AllowableWarnings.Add(_transfer, typeof(StockLevelBelowZeroException));
            Application.AllowableWarnings.Add(_transfer, typeof(InsufficientFreeStockException));
            _transfer.StockItem = stockItem;
            _transfer.LocationFrom = fromBinItem;
            _transfer.TraceableAdjustment.Populate();
            Application.AllowableWarnings.DeleteAll(_transfer);
        }

        public void Dispose()
        {
            _transfer?.Dispose();
            _transfer = null;
        }
    }
}
