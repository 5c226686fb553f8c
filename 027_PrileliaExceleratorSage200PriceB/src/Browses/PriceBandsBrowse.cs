using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    /// <summary>
    /// The price bands offered for printing: the bands named on the sheet, or every band when the
    /// sheet names none.
    /// </summary>
    public class PriceBandsBrowse : PriceBandsBrowseByList, IPriceBandsBrowse
    {
        public PriceBandsBrowse(List<string> priceBands, IPriceBandsAPI priceBandsAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(args => priceBandsAPI.GetPriceBandsBrowse(args).Where(x => priceBands == null || priceBands.Count == 0 || priceBands.Contains(x.Name)).Cast<object>().ToList(),
                browseExceleratorBaseParams, "PriceBandsBrowse")
        {
            UseMultiSelectionDelegate = () => true;
        }
    }
}
