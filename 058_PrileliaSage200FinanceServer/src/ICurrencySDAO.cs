using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SOP;
using Sage.Accounting.SystemManager;

namespace Prilelia.Sage200.Finance.Server
{
    public interface ICurrencySDAO : ISageBaseDAO
    {
        List<CodeAndNameDTO> GetCurrencies();
        /// <summary>
        /// Looks up by ISO code. Unlike GetFinancialCurrency, it does not limit the result to
        /// currencies set up in Sage.
        /// </summary>
        CurrencyISOCode GetCurrency(string code);
        
        /// <summary>
        /// This method is used in setting the currency code in the sales order screen.
        /// This method usually will be getting used as will be getting data from cache.
        /// Please refer 'CacheResultByCompany' attribute applied over 'GetCurrencies' method(implemented in the BrowseServicesServer class).
        /// Financial currency collection contains currencies setup in Sage, only those will be passed further. 
        /// </summary>
        List<CodeAndNameDTO> GetFinancialCurrencies();
        /// <summary>
        /// Returns only a currency that has been set up in Sage as a financial currency.
        /// </summary>
        FinancialCurrency GetFinancialCurrency(string code);
    }
}
