/*
 * Copies the batch and serial-number defaults from the product group onto a new traceable Sage
 * stock item. This validator always returns true: it only fills values and never rejects.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Stock.Server.Validation.BatchAndSerialNumber
{
    public class DefaultBatchSerialValueValidator : StockBaseValidator
    {
        public DefaultBatchSerialValueValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            StockServerDAO stockServerDAO,
            IStockSystemValuesProvider stockSystemValuesProvider)
            : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {

        }
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            var stockItem = (StockItem)objectToValidate.SageObject;
            // Existing items keep their stored settings, and non-traceable items are left alone.
            if (!stockItem.IsNew || !stockItem.IsItemTraceable)
                return true;

            var pg = stockItem.ProductGroup;

            // The type is assigned first because the next line reads it back.
            stockItem.TraceableType = pg.TraceableType;
            // Single-batch sale is kept only for batch items. For example, if the group allows
            // single batch but the type is serial, the result is false.
            stockItem.SaleFromSingleBatch = pg.SaleFromSingleBatch && stockItem.TraceableType == TraceableTypeEnum.EnumTraceableTypeBatch;
            // Ex20612Exception is registered as an allowable warning for this item only when the
            // group forbids duplicate numbers, and this happens before the flag is assigned.
            if (!pg.AllowDuplicateNumbers)
                Sage.Accounting.Application.AllowableWarnings.Add(stockItem, typeof(Ex20612Exception));
            stockItem.AllowDuplicateNumbers = pg.AllowDuplicateNumbers;
            stockItem.UsesAlternativeRef = pg.UsesAlternativeRef;
            stockItem.UsesUseByDate = pg.UsesUseByDate;
            stockItem.UsesSellByDate = pg.UsesSellByDate;
            return true;
        }
    }
}
