/*
 * Lists the ways a new band's starting prices can be set, as code-and-name items that GetData
 * fetches from the price band API's selling price terms.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    /// <summary>
    /// The ways a new price band's starting prices can be set (the selling price terms).
    /// </summary>
    public class SetStartingPricesBrowse : CodeAndNameItemsBrowseNew, ISetStartingPricesBrowse
    {
        private readonly IPriceBandsAPI _priceBandsAPI;

        public SetStartingPricesBrowse(IPriceBandsAPI priceBandsAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            // A null API fails here, at construction, rather than later when the data is first
            // fetched.
            _priceBandsAPI = priceBandsAPI ?? throw new ArgumentNullException(nameof(priceBandsAPI));
        }

        protected override string FormCaption => "Set Starting Prices";

        /// <summary>
        /// The terms come back from the API as they are, with no filtering or sorting done here.
        /// </summary>
        protected override IList<CodeAndNameDTO> GetData() => _priceBandsAPI.GetSellingPriceTerms();
    }
}
