/*
 * Looks up currencies in Sage at two levels: ISO currency codes, and the financial currencies that
 * are built on them. Each level can be read as a list of code/name pairs or as a single record.
 * GetFinancialCurrency chains the levels: it first resolves the ISO code through GetCurrency, then
 * fetches the financial currency attached to it. It returns null if either step finds nothing.
 */
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.SystemManager;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.DTO.Base.Interfaces;
using System;

namespace Prilelia.Sage200.Finance.Server
{
    public class CurrencySDAO : SageDAOBase, ICurrencySDAO
    {
        public CurrencySDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        public List<CodeAndNameDTO> GetCurrencies()
        {
            var isoCodes = CurrencyISOCodesFactory.Factory.CreateNew();
            // Read-committed isolation keeps uncommitted rows out of the list.
            isoCodes.IsolationLevel = System.Data.IsolationLevel.ReadCommitted;
            // No ordering is applied, so the list follows the store's enumeration order.
            return isoCodes.Cast<CurrencyISOCode>().Select(c => new CodeAndNameDTO(c.Code, c.Name)).ToList();
        }

        public CurrencyISOCode GetCurrency(String code)
        {
            var isoCodes = CurrencyISOCodesFactory.Factory.CreateNew();
            // The Code filter restricts the query; when First is null the method returns null.
            isoCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", code));

            if (isoCodes.First != null)
                return isoCodes.First;

            return null;
        }

        public List<CodeAndNameDTO> GetFinancialCurrencies()
        {
            var ccyCodes = FinancialCurrenciesFactory.Factory.CreateNew();
            var codes = new List<CodeAndNameDTO>();
            foreach (FinancialCurrency function in ccyCodes)
            {
                // Code and name come from the ISO record linked to each financial currency, so
                // each entry has the same shape as a GetCurrencies entry.
                codes.Add(new CodeAndNameDTO { Code = function.CurrencyISOCode.Code, Name = function.CurrencyISOCode.Name });
            }
            // Sorted by ISO code, e.g. EUR, GBP, USD.
            return codes.OrderBy(x => x.Code).ToList();
        }

        public FinancialCurrency GetFinancialCurrency(string code)
        {
            // An unknown ISO code returns null before FetchByISOCode is reached.
            var ccy = GetCurrency(code);
            if (ccy == null)
                return null;

            var fCurrency = FinancialCurrencyFactory.Factory.FetchByISOCode(ccy);
            if (fCurrency != null)
                return fCurrency;

            return null;
        }
    }
}
