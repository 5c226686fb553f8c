using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

namespace Prilelia.Excelerator.Sage200.Browses.Ledger
{
    /// <summary>
    /// The trader columns an invoice takes from the picked supplier or customer besides its
    /// account, names and postcode: the currency, and the trader's default nominal account for the
    /// lines.
    /// </summary>
    public class TraderToLedgerMappings<THeader, TDetail> where THeader : LedgerDTO where TDetail : LedgerDetailDTO
    {
        /// <summary>
        /// Range name to trader browse column; a new dictionary on every call.
        /// </summary>
        public Dictionary<string, string> GetTradersViewMappings()
        {
            return new Dictionary<string, string>
            {
                { ExUtils.GetFullPropertyName<THeader>(x => x.AccountCurrency), TradersSchema.CurrencySymbol },
                { ExUtils.GetFullPropertyName<TDetail>(x => x.NominalAccountDTO.AccountReference), TradersSchema.DefaultNominalCode },
                { ExUtils.GetFullPropertyName<TDetail>(x => x.NominalAccountDTO.CostCentre), TradersSchema.DefaultCostCentre },
                { ExUtils.GetFullPropertyName<TDetail>(x => x.NominalAccountDTO.Department), TradersSchema.DefaultDepartment }
            };
        }
    }
}
