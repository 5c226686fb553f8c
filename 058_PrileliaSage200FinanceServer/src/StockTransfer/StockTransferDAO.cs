/*
 * Builds and posts Sage 200 location-to-location stock transfers, and lists the batch or serial
 * numbers that can be picked from a bin. SaveStockTransfers wraps a whole batch in one
 * object-store transaction. For each transfer it calls BuildSageObject, which resolves the stock
 * item and bins, sets the quantity and selects traceable items, and then posts the result.
 * GetDetails builds a transfer that is never posted, only so that its traceable adjustment lists
 * what the source bin holds. Both paths register error types as allowable warnings on the transfer
 * object while it is built, and remove them afterwards.
 */
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Core;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Exceptions;
using Sage.Accounting;
using Sage.Accounting.Stock.Views;

namespace Prilelia.Sage200.Finance.Server.StockTransfer
{
    public class StockTransferDAO : SageDAOBase, IStockTransferDAO
    {
        private readonly IDateTimeProvider _dateTimeProvider;

        /// <summary>
        /// Now supplies the default transfer date.
        /// </summary>
        public StockTransferDAO(IDAOServiceAggregate daoServiceAggregate, IDateTimeProvider dateTimeProvider) : base(daoServiceAggregate)
        {
            Ensure.IsNotNull(nameof(dateTimeProvider), dateTimeProvider);
            _dateTimeProvider = dateTimeProvider;
        }

        /// <summary>
        /// Every transfer is posted inside one transaction. If any build or post throws, Commit is
        /// skipped, so the batch is committed all together or not at all.
        /// </summary>
        public void SaveStockTransfers(StockTransferBaseDTO dtos)
        {
            using (var sageTran = new PersistentObjectTransaction())
            {
                foreach (StockTransferDTO transfer in dtos.StockTransferList)
                {
                    SaveSingle(transfer);
                }

                sageTran.Commit();
            }
        }

        private void SaveSingle(StockTransferDTO transfer)
        {
            Sage.Accounting.Stock.LocationMovementTransfer ltm = BuildSageObject(transfer);
            // Only traceable items have an adjustment, and it is confirmed before posting so that
            // the selected batches or serials are used.
            ltm.TraceableAdjustment?.Confirm();
            ltm.Post();
            ltm.Dispose();
        }

        /// <summary>
        /// An existing transfer can be passed in to be completed. Its stock item and locations are
        /// replaced only when they are missing. surpressErrors also turns on
        /// surpressStockLevelBelowZeroException, and it registers the listed stock-level exceptions
        /// as warnings for this object only until the method ends.
        /// </summary>
        public Sage.Accounting.Stock.LocationMovementTransfer BuildSageObject(StockTransferDTO transfer, Sage.Accounting.Stock.LocationMovementTransfer existing = null, bool surpressStockLevelBelowZeroException = false, bool surpressErrors = false)
        {
            surpressStockLevelBelowZeroException |= surpressErrors;

            Sage.Accounting.Stock.LocationMovementTransfer ltm = existing == null ? new Sage.Accounting.Stock.LocationMovementTransfer() : existing;

            if(surpressErrors)
            {
                Type[] errors = { typeof(StockLevelBelowZeroException),
                            typeof(InsufficientFreeStockException),
                            typeof(StockItemHoldingBelowMinimumLevelException),
                            typeof(StockItemHoldingBelowReorderLevelException),
                            typeof(StockItemHoldingExceedsMaximumException),
                            typeof(InsufficientFreeStockDUPEException),
                            typeof(Ex20591Exception),
                            typeof(IdenticalCreditDebitCodesException) };

                foreach (Type errorType in errors)
                {
                    Application.AllowableWarnings.Add(ltm, errorType);
                }
            }

            // A transfer with no date is stamped with the current time from the injected provider.
            ltm.TransferDate = transfer.TransferDate ?? _dateTimeProvider.Now;
            ltm.Reference = transfer.Reference;
            ltm.SecondReference = transfer.SecondReference;

            if (ltm.StockItem == null || string.IsNullOrEmpty(ltm.StockItem.Code))
            {
                ltm.StockItem = GetStockItem(transfer.StockCode);
            }

            decimal maxTranferQty = 0;

            // When below-zero errors are suppressed, the quantity is set before the locations.
            // Otherwise it is set after them.
            if(surpressStockLevelBelowZeroException)
            {
                maxTranferQty = SetQuantity(transfer, ltm);
            }

            if (ltm.LocationFrom == null || ltm.LocationFrom.BinItem.IsNull)
            {
                ltm.LocationFrom = GetBinItem(transfer.StockLocation.Warehouse, transfer.StockLocation.BinDTO.Bin, ltm.StockItem);
            }

            if (ltm.LocationTo == null || ltm.LocationTo.BinItem.IsNull)
            {
                ltm.LocationTo = GetBinItem(transfer.TransferredTo.Warehouse, transfer.TransferredTo.BinDTO.Bin, ltm.StockItem);
            }

            if (!surpressStockLevelBelowZeroException)
            {
                maxTranferQty = SetQuantity(transfer, ltm);
            }

            // Traceable selection happens only if at least one detail has a non-blank batch or
            // serial number and a positive quantity.
            if (transfer.StockTransferDetailList.Any(detail =>
            {
                if(string.IsNullOrWhiteSpace(detail.BatchSerialNumber))
                {
                    return false;
                }

                return detail.Quantity.HasValue && detail.Quantity.Value > decimal.Zero;
            }))
            {
                ltm.TraceableAdjustment.Populate();

                // Each positive-quantity detail must match an adjustment item by identification
                // number, with null treated as empty. First throws InvalidOperationException when
                // the number is not held in the source bin. A match is selected with the detail's
                // own quantity.
                foreach (StockTransferDetailDTO detail in transfer.StockTransferDetailList.Where(d => d.Quantity.HasValue && d.Quantity.Value > decimal.Zero))
                {
                    TraceableAdjustmentItem adjustment =
                        ((TraceableGoodsOutAdjustment)ltm.TraceableAdjustment)
                        .AdjustmentItems.Cast<TraceableAdjustmentItem>().Select(a => a)
                    .Where(a => (a.IdentificationNo ?? "") == (detail.BatchSerialNumber ?? "")).First();

                    adjustment.IsSelected = true;
                    adjustment.Quantity = detail.Quantity.Value;
                }

                // The adjustment's activity quantity is the total transfer quantity returned by
                // SetQuantity. For example, details of 3 and 2 give 5.
                ltm.TraceableAdjustment.ActivityQuantity = maxTranferQty;                        
            }

            if(surpressErrors)
            {
                Application.AllowableWarnings.DeleteAll(ltm);
            }

            return ltm;
        }

        /// <summary>
        /// A single detail supplies its own quantity, and several details are summed, so 4, 1 and
        /// 0.5 give 5.5. An empty list sums to 0, while a detail with a null quantity throws
        /// InvalidOperationException.
        /// </summary>
        private decimal SetQuantity(StockTransferDTO transfer, LocationMovementTransfer ltm)
        {
            decimal transferQuantity = 0;
            if (transfer.StockTransferDetailList.Count == 1)
            {
                transferQuantity = transfer.StockTransferDetailList.First().Quantity.Value;
            }
            else
            {
                transferQuantity = transfer.StockTransferDetailList.Select(d => d.Quantity.Value).Sum();
            }

            ltm.TransferQuantity = transferQuantity;

            return transferQuantity;
        }

        private StockItem GetStockItem(string code)
        {
            return new StockItems()[code];
        }

        /// <summary>
        /// Finds the bin by item, warehouse name and bin name, and throws with all three named when
        /// none matches. If several rows match, the first one's BinItem is returned.
        /// </summary>
        private BinItem GetBinItem(string warehouse, string bin, StockItem stockItem)
        {
            BinItemWarehouseViews binItems = new BinItemWarehouseViews();
            binItems.Query.Filters.Add(new Filter(BinItemWarehouseView.ItemDbKeyField.ToString(), stockItem));
            binItems.Query.Filters.Add(new Filter(Warehouse.NameField.ToString(), warehouse));
            binItems.Query.Filters.Add(new Filter(BinItemWarehouseView.BinNameField.ToString(), bin));
            binItems.Find();
            if(binItems.IsEmpty)
            {
                throw new Exception($"Bin {bin} not found for warehouse {warehouse} and stock code {stockItem.Code}");
            }
            BinItemWarehouseView firstResult = binItems.First;

            return firstResult.BinItem;
        }

        /// <summary>
        /// Stock code, warehouse and bin must all be non-blank, and the item must exist and be
        /// batch or serial traceable, or a descriptive Exception is thrown.
        /// </summary>
        public List<StockTransferDetailDTO> GetDetails(string stockCode, string fromWarehouse, string fromBin)
        {
            if (string.IsNullOrWhiteSpace(stockCode))
            {
                throw new Exception("Please provide a stock code");
            }

            if (string.IsNullOrWhiteSpace(fromWarehouse))
            {
                throw new Exception("Please provide a location warehouse");
            }

            if (string.IsNullOrWhiteSpace(fromBin))
            {
                throw new Exception("Please provide a location bin");
            }

            StockItem stockItem;
            try
            {
                stockItem = new StockItems()[stockCode];
            }
            catch (ArgumentOutOfRangeException)
            {
                throw new Exception($"No stock item found with code {stockCode}");
            }

            if (stockItem.TraceableType == TraceableTypeEnum.TRACEABLE_TYPE_NONTRACEABLE)
            {
                throw new Exception($"Cannot find batch/serial numbers: stock item {stockCode} is not traceable");
            }

            BinItem bin = GetBinItem(fromWarehouse, fromBin, stockItem);

            Sage.Accounting.Stock.LocationMovementTransfer ltm = new LocationMovementTransfer();

            // This list adds the broad SageAccountingException to the types used in
            // BuildSageObject, so that setting the location and populating the adjustment do not
            // fail on stock-level or accounting checks during the lookup.
            Type[] errors = { typeof(StockLevelBelowZeroException),
                            typeof(InsufficientFreeStockException),
                            typeof(StockItemHoldingBelowMinimumLevelException),
                            typeof(StockItemHoldingBelowReorderLevelException),
                            typeof(StockItemHoldingExceedsMaximumException),
                            typeof(InsufficientFreeStockDUPEException),
                            typeof(Ex20591Exception),
                            typeof(IdenticalCreditDebitCodesException),
                            typeof(SageAccountingException)};

            foreach (Type errorType in errors)
            {
                Application.AllowableWarnings.Add(ltm, errorType);
            }

            ltm.StockItem = stockItem;
            ltm.LocationFrom = bin;
            ltm.TraceableAdjustment.Populate();

            Application.AllowableWarnings.DeleteAll(ltm);

            // Every traceable item that the populated adjustment offers for the source bin becomes
            // one detail DTO.
            return ((TraceableGoodsOutAdjustment)ltm.TraceableAdjustment).AdjustmentItems.Cast<TraceableAdjustmentItem>().Select(item => ToDetailDto(item, stockItem.TraceableType)).ToList();
        }

        /// <summary>
        /// The store reports an unset date as DateTime.MinValue, and this converts it to null.
        /// </summary>
        private DateTime? ToNullDate(DateTime value)
        {
            if (value == DateTime.MinValue)
            {
                return null;
            }
            return value;
        }

        /// <summary>
        /// Every DTO gets the identification number and sell-by date. Serial items add the
        /// available quantity, and batch items add the supplier, receipt and use-by dates and the
        /// allocated flag.
        /// </summary>
        private StockTransferDetailDTO ToDetailDto(TraceableAdjustmentItem item, TraceableTypeEnum type)
        {
            StockTransferDetailDTO itemDto = new StockTransferDetailDTO();
            itemDto.BatchSerialNumber = item.IdentificationNo;
            itemDto.SellBy = ToNullDate(item.SellByDate);
            if (type == TraceableTypeEnum.TRACEABLE_TYPE_SERIAL)
            {
                itemDto.QuantityAvailable = item.AvailableQuantity;
            }
            else if (type == TraceableTypeEnum.TRACEABLE_TYPE_BATCH)
            {
                itemDto.Supplier = item.SupplierRef;
                itemDto.Received = ToNullDate(item.ReceiptDate);
                itemDto.UseBy = ToNullDate(item.UseByDate);
                itemDto.Allocated = item.IsAllocated;
            }

            return itemDto;
        }
    }
}
