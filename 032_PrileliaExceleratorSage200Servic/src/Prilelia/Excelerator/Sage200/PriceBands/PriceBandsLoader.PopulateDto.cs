using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public partial class PriceBandsLoader
    {
        /// <summary>
        /// Fills the band from its single-cell ranges, then adds one line per non-blank key row,
        /// each stamped with the product code. Lines are skipped when details are not wanted or
        /// the band has no name, and (with IgnoreNoPriceOrStdIndicator) lines with neither a price
        /// nor the standard-price indicator.
        /// </summary>
        private PriceBandsDTO PopulateDto(PriceBandsDTO parentObject, Dictionary<RangeStatus, object> singleItemRangeValue,
            Dictionary<RangeStatus, object[,]> multiRowRangeValues, Dictionary<RangeStatus, object[,]> customerRangeValues,
            RangeStatus keyRange, bool populateDetails, RangeStatus productServiceCodeRangeStatus = null)
        {
            foreach (var s in singleItemRangeValue)
            {
                SetValue(parentObject, s.Key, 1);
            }
            if (!populateDetails || string.IsNullOrWhiteSpace(parentObject.Name))
            {
                return parentObject;
            }

            // The row count comes from the first multi-row range; the group's ranges are the
            // same size.
            for (var i = 1; i <= multiRowRangeValues.First().Key.RangeSize; i++)
            {
                var child = GetChildObject(typeof(PriceBandsDetailDTO), i, multiRowRangeValues, keyRange);
                if (child == null)
                {
                    continue;
                }
                if (productServiceCodeRangeStatus != null)
                {
                    SetValue(child, productServiceCodeRangeStatus, i);
                }
                child.SourceId = i;

                var details = (PriceBandsDetailDTO)child;
                if (IgnoreNoPriceOrStdIndicator && !details.Price.HasValue && !details.UseStandardPrice.HasValue)
                {
                    continue;
                }
                parentObject.Children.AddChild(child);
            }
            return parentObject;
        }
    }
}
