/*
 * Checks that every batch or serial number asked for in a transfer is among the traceable items
 * available in the source bin. It adds one message for each number that is not.
 */
using Prilelia.API.Common;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Stock;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Linq;
using Prilelia.Sage200.Finance.Server.Helper;

namespace Prilelia.Sage200.StockTransfers.Server.Validation
{
    public class BatchSerialValidator : DTOValidatorBase<StockTransferDTO>
    {
        /// <summary>
        /// StockItem and FromBinItem must be set before validation. A null StockItem throws at the
        /// traceable-type check.
        /// </summary>
        public StockItem StockItem { get; set; }
        public BinItem FromBinItem { get; set; }

        protected override bool InternalValidate(StockTransferDTO objectToValidate)
        {
            var isValid = true;
            // Untraceable items have no batch or serial numbers, so they pass without any lookup.
            if (StockItem.TraceableType == TraceableTypeEnum.None)
            {
                return isValid;
            } 

            using (var traceableCheck = new TraceableAdjustmentHelper())
            {
                traceableCheck.GetAvailableItems(StockItem, FromBinItem);
                // Builds a set of the identification numbers that the goods-out adjustment lists
                // as available for this item and bin.
                HashSet<string> availableBatchSerials = new HashSet<string>(traceableCheck.TraceableGoodsOutAdjustment.AdjustmentItems.Cast<TraceableAdjustmentItem>().Select(a => a.IdentificationNo));

                // Pending changes on the adjustment are discarded only in Save mode. The helper is
                // disposed in every mode when the using block ends.
                if (ValidationMode == Prilelia.DTO.Base.Enums.ValidationMode.Save)
                {
                    traceableCheck.TraceableGoodsOutAdjustment.DiscardAllChanges();
                }

                // Duplicate requests are collapsed first. For example, details asking for A, B and
                // B with only A available give a single message for B.
                foreach (var invalidBatchSerial in new HashSet<string>(objectToValidate.StockTransferDetailList.Select(d => d.BatchSerialNumber)).Except(availableBatchSerials))
                {
                    var batchSerialMore = "Batch/Serial";
                    // The label follows the item's traceable type and stays the combined
                    // "Batch/Serial" for any other type.
                    switch (StockItem.TraceableType)
                    {
                        case TraceableTypeEnum.Serial:
                            batchSerialMore = "Serial";
                            break;
                        case TraceableTypeEnum.Batch:
                            batchSerialMore = "Batch";
                            break;
                        default:
                            break;
                    }

                    // Parameters are set anew before each message in the order label, number,
                    // stock code, warehouse, bin.
                    MessageParameters = new List<string>() { batchSerialMore, invalidBatchSerial, objectToValidate.StockCode, objectToValidate.StockLocation.Warehouse, objectToValidate.StockLocation.BinDTO.Bin };
                    AddMessage("InvalidBatchSerial");
                    isValid = false;
                }
            }

            return isValid;
        }
    }
}
