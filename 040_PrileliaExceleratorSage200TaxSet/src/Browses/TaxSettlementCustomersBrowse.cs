using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.TaxSettlement.Browses
{
    /// <summary>
    /// Customer picker that fills the sheet from tax settlement account fields instead of the
    /// general customer schema.
    /// </summary>
    public class TaxSettlementCustomersBrowse : Excelerator.Sage200.Browses.CustomersBrowse
    {
        public TaxSettlementCustomersBrowse(Prilelia.Excelerator.Sage200.Types.Browse.ISLBrowseServiceParams browseServiceParams)
            : base(browseServiceParams.SLBrowseServices.CustomersByFieldsAsObjects, browseServiceParams.SLBrowseServices.GetCustomerMetadata, browseServiceParams, "TaxSettlementCustomers")
        {
        }

        /// <summary>
        /// Key/value pairs of fields to populate - define here so that you can be certain they will be populated
        /// Format is Key: Excel range, Value: Property path as defined in CustomerSchema, use ExUtils.GetFullPropertyName
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate => new Dictionary<string, string>
        {
            { Prilelia.Excelerator.Types.MetaData.ExUtils.GetFullPropertyName<TaxSettlementAccountDTO>(x=>x.Account), CustomerSchema.Reference },
            { Prilelia.Excelerator.Types.MetaData.ExUtils.GetFullPropertyName<TaxSettlementAccountDTO>(x=>x.ShortName), CustomerSchema.ShortName },
            { Prilelia.Excelerator.Types.MetaData.ExUtils.GetFullPropertyName<TaxSettlementAccountDTO>(x=>x.Name), CustomerSchema.Name }
        };
        
    }
}
