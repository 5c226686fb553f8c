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
        /// <summary>
        /// Key/value pairs of fields to populate - define here so that you can be certain they will be populated
        /// Format is Key: Excel range, Value: Property path as defined in CustomerSchema, use ExUtils.GetFullPropertyName
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate => new Dictionary<string, string>
        {
            { _reference, Prilelia.Excelerator.Types.MetaData.ExUtils.GetFullPropertyName<TaxSettlementAccountDTO>(x=>x.Account) },
            { _shortName, Prilelia.Excelerator.Types.MetaData.ExUtils.GetFullPropertyName<TaxSettlementAccountDTO>(x=>x.ShortName) },
            { _name, Prilelia.Excelerator.Types.MetaData.ExUtils.GetFullPropertyName<TaxSettlementAccountDTO>(x=>x.Name) }
        };
        
    }
}
