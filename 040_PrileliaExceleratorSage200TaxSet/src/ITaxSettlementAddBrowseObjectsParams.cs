/*
 * Extends the Sage 200 add-browse parameters with two tax settlement browse objects that can be
 * set and read.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.TaxSettlement.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;


namespace Prilelia.Excelerator.Sage200.TaxSettlement
{
    public interface ITaxSettlementAddBrowseObjectsParams : IS200AddBrowseObjectsParams
    {
        TaxSettlementAllocationDetails TaxSettlementAllocationDetails { get; set; }
        /// <summary>
        /// Typed as the base CustomersBrowse, so any customers browse fits.
        /// </summary>
        CustomersBrowse TaxSettlementCustomersBrowse { get; set; }
    }
}
