/*
 * A code-and-name browse whose rows come from the supplier price list API's lead time units, shown
 * under the caption "Lead Time Units". Only the caption and the data source are given here.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceList;

namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Browse
{
    /// <summary>
    /// Lists the lead time units the price list server offers.
    /// </summary>
    public class LeadTimeUnits : CodeAndNameItemsBrowseNew
    {
        private readonly ISupplierPriceListAPI _supplierPriceListAPI;

        public LeadTimeUnits(ISupplierPriceListAPI supplierPriceListAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(browseExceleratorBaseParams)
        {
            _supplierPriceListAPI = supplierPriceListAPI ?? throw new ArgumentNullException(nameof(supplierPriceListAPI));
        }

        protected override string FormCaption => "Lead Time Units";

        /// <summary>
        /// The API is called each time GetData runs; this class keeps no copy of the list.
        /// </summary>
        protected override IList<CodeAndNameDTO> GetData() => _supplierPriceListAPI.GetLeadTimeUnits();
    }
}
