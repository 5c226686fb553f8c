/*
 * Lists the currencies a price band can be priced in, as code-and-name items that GetData fetches
 * from the price band API when the base browse asks for its data.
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
    /// The currencies a price band can be priced in.
    /// </summary>
    public class Currencies : CodeAndNameItemsBrowseNew, ICurrenciesBrowse
    {
        private readonly IPriceBandsAPI _priceBandsAPI;

        public Currencies(IPriceBandsAPI priceBandsAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            // A null API fails here, at construction, rather than later when the data is first
            // fetched.
            _priceBandsAPI = priceBandsAPI ?? throw new ArgumentNullException(nameof(priceBandsAPI));
        }

        protected override string FormCaption => "Currencies";

        /// <summary>
        /// Returns the API's list as it is, with no filtering or sorting done here.
        /// </summary>
        protected override IList<CodeAndNameDTO> GetData() => _priceBandsAPI.GetCurrencies();
    }
}
