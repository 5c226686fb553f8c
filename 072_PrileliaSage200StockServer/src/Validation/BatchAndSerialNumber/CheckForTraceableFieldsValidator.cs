/*
 * Rejects a request that sets batch or serial-number fields on a stock item whose product group is
 * not traceable. A field counts as set whenever it is non-null, whatever its value. If the group
 * is traceable, no field is checked here.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using System.Linq.Expressions;

namespace Prilelia.Sage200.Stock.Server.Validation.BatchAndSerialNumber
{
    public class CheckForTraceableFieldsValidator : StockBaseValidator
    {
        public CheckForTraceableFieldsValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            StockServerDAO stockServerDAO,
            IStockSystemValuesProvider stockSystemValuesProvider)
            : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {

        }
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            // The cast assumes SageObject holds a Sage StockItem. The test uses the product
            // group's ItemsAreTraceable flag, not the item's own setting.
            if (!((Sage.Accounting.Stock.StockItem)objectToValidate.SageObject).ProductGroup.ItemsAreTraceable)
            {
                // Any non-null value fails the check, including false or zero. For example,
                // UsesSellByDates = false on an item in a non-traceable group is rejected.
                if(   objectToValidate.UsesAlternativeRef !=null
                    ||objectToValidate.UsesSellByDates    !=null
                    ||objectToValidate.UsesUseByDates     !=null
                    ||objectToValidate.IncludeNosOnCountSheets     !=null
                    ||objectToValidate.ShelfLifeType      !=null
                    ||objectToValidate.SepCharacter       !=null
                    ||objectToValidate.AutoGeneratePrefix !=null
                    ||objectToValidate.NextAvailableNumber!=null
                    ||objectToValidate.AutoGeneratePadding!=null
                    ||objectToValidate.AllowDuplicateNumbers!=null
                    ||objectToValidate.ShelfLife          !=null
                    ||objectToValidate.BatchSerialRecorded!=null
                    ||objectToValidate.IncludeNosOnCountSheets != null
                    ||objectToValidate.SingleBatch   !=null
                    ||objectToValidate.ShelfLifeType !=null
                    )
                    {
                        // Only one message is added, however many fields were supplied.
                        AddMessage("CannotUseTraceableFieldsUnlessTraceable");
                            return false;
                    }
            }
                // Reached when the group is traceable or when every listed field is null.
                return true;
        }
    }
}
