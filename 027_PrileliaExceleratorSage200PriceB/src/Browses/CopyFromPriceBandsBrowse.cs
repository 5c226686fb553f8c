/*
 * Offers the company's price bands as code-and-name items for a new band to copy its starting
 * prices from; each band row from the price band API becomes an item whose code is the band's name
 * and whose name is its description.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    /// <summary>
    /// The price bands a new band can copy its starting prices from.
    /// </summary>
    public class CopyFromPriceBandsBrowse : ServiceCodeAndNameBrowse, ICopyFromPriceBandsBrowse
    {
        /// <summary>
        /// The lambda builds fresh, default BrowseGetDataArgs rather than taking any from the
        /// browse.
        /// </summary>
        public CopyFromPriceBandsBrowse(IPriceBandsAPI priceBandsAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(() => priceBandsAPI.GetPriceBandsBrowse(new BrowseGetDataArgs()).Select(x => new CodeAndNameDTO(x.Name, x.Description)).ToList(),
                browseExceleratorBaseParams, settingsFileName)
        {
        }

        protected override string FormCaption => "Copy Prices From Price Band";
    }
}
