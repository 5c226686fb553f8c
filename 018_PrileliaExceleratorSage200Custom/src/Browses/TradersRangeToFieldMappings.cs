using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

namespace Prilelia.Excelerator.Sage200.Customers.Browses
{
    /// <summary>
    /// The trader ranges that the browse's own columns fill: account reference, name and short
    /// name. A sheet with no other ranges needs no download of the picked accounts.
    /// </summary>
    public class TradersRangeToFieldMappings
    {
        /// <summary>
        /// Range name to customer browse column; a new dictionary on every call.
        /// </summary>
        public Dictionary<string, string> GetCustomerViewMappings<T>() where T : TraderDTO
        {
            return new Dictionary<string, string>
            {
                { ExUtils.GetFullPropertyName<T>(x => x.AccountReference), CustomerSchema.Reference },
                { ExUtils.GetFullPropertyName<T>(x => x.Name), CustomerSchema.Name },
                { ExUtils.GetFullPropertyName<T>(x => x.ShortName), CustomerSchema.ShortName }
            };
        }
    }
}
