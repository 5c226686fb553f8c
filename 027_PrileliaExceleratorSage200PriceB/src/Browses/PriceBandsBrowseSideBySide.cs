using System.Linq;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    /// <summary>
    /// The price band picker of a side-by-side band's name range, with its own saved layout.
    /// </summary>
    public class PriceBandsBrowseSideBySide : PriceBandsBrowseByList, IPriceBandsBrowseSideBySide
    {
        public PriceBandsBrowseSideBySide(IPriceBandsAPI priceBandsAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(args => priceBandsAPI.GetPriceBandsBrowse(args).Cast<object>().ToList(), browseExceleratorBaseParams, "PriceBandsBrowseSideBySide")
        {
        }
    }
}
