/*
 * Extends the shared range validation for stock sheets with one cross-range rule: if the cached
 * range data has any location level or bin range but no warehouse range, an error is recorded.
 * That error comes before whatever the base validator returns, and the combined list is returned.
 */
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.Stock
{
    public class StockRangeStatusValidator : RangeStatusValidator
    {
        public StockRangeStatusValidator(
            ISpreadsheetIO spreadsheetIo,
            IReadonlyRangeGroupStatusCache rangeGroupStatusCache,
            IExcelMetaDataCache excelMetaDataCache) :
            base(spreadsheetIo, rangeGroupStatusCache, excelMetaDataCache)
        { }

        protected override List<ErrorMessageDTO> InternalValidateRanges(bool throwExceptionOnError)
        {
            var validationResults = new List<ErrorMessageDTO>();

            var ranges = RangeGroupStatusCache.GetData();

            var warehousePresent = ranges.PropertyExists<LocationStockDto>(x => x.Warehouse);

            // Any one of these five ranges is enough to require the warehouse range.
            var locationRangesCheck = new List<bool>
            {
                ranges.PropertyExists<LocationStockDto>(x => x.MaximumLevel),
                ranges.PropertyExists<LocationStockDto>(x => x.MinimumLevel),
                ranges.PropertyExists<LocationStockDto>(x => x.ReorderLevel),
                ranges.PropertyExists<BinDTO>(x => x.Bin),
                ranges.PropertyExists<BinDTO>(x => x.AllocationPriority),
            };

            // For example, a sheet with only a MinimumLevel range and no Warehouse range gets
            // exactly one error here.
            if (locationRangesCheck.Contains(true) && !warehousePresent)
            {
                validationResults.Add(new ErrorMessageDTO(
                    "ShouldIncludeWarehouseIfLocationRangesArePresent",
                    "Warehouse range should be added if any Locations range is present on sheet"));
            }

            // throwExceptionOnError is passed only to the base checks; the warehouse error above
            // is returned, not thrown.
            validationResults.AddRange(base.InternalValidateRanges(throwExceptionOnError));

            return validationResults;
        }
    }
}
