using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// The order header ranges that the picked customer or supplier fills besides its account and
    /// names: the address, the country code and the currency.
    /// </summary>
    public class OrderRangeToFieldMappings
    {
        /// <summary>
        /// Range name to trader browse column; a new dictionary on every call.
        /// </summary>
        public Dictionary<string, string> TradersViewMappings<T>() where T : OrderDTO
        {
            return new Dictionary<string, string>
            {
                { ExUtils.GetFullPropertyName<T>(x => x.AddressLine1), TradersSchema.Address1 },
                { ExUtils.GetFullPropertyName<T>(x => x.AddressLine2), TradersSchema.Address2 },
                { ExUtils.GetFullPropertyName<T>(x => x.AddressLine3), TradersSchema.Address3 },
                { ExUtils.GetFullPropertyName<T>(x => x.AddressLine4), TradersSchema.Address4 },
                { ExUtils.GetFullPropertyName<T>(x => x.City), TradersSchema.City },
                { ExUtils.GetFullPropertyName<T>(x => x.County), TradersSchema.County },
                { ExUtils.GetFullPropertyName<T>(x => x.DeliveryPostcode), TradersSchema.PostCode },
                { ExUtils.GetFullPropertyName<T>(x => x.CountryCode), TradersSchema.CountryCode },
                { ExUtils.GetFullPropertyName<T>(x => x.Currency), TradersSchema.CurrencySymbol }
            };
        }
    }
}
