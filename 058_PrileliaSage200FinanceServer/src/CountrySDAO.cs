/*
 * Reads Sage country codes through the Sage object store. It returns them either as a list of
 * code/name pairs ordered by code, or as a single CountryCode looked up by code. The cached
 * overload hands the uncached GetCounty to the cache manager as its loader, so both lookups use
 * the same filtered query.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Sage.Accounting.SystemManager;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.Finance.Server
{
    public class CountrySDAO : SageDAOBase, ICountrySDAO
    {
        public CountrySDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        public List<CodeAndNameDTO> GetCountries()
        {
            var cCodes = CountryCodesFactory.Factory.CreateNew();
            // Read-uncommitted isolation lets the full list be read without waiting on other
            // transactions' locks, at the risk of including rows not yet committed.
            cCodes.IsolationLevel = System.Data.IsolationLevel.ReadUncommitted;
            // The sort runs in memory after enumeration, so the output is ordered by code whatever
            // order the store returns.
            return cCodes.Cast<CountryCode>().Select(item => new CodeAndNameDTO(item.Code, item.Name)).OrderBy(x => x.Code).ToList();
        }

        public CountryCode GetCounty(string code)
        {
            var cCodes = CountryCodesFactory.Factory.CreateNew();
            // Filtering on the Code column narrows the query, and Find runs before First is read
            // so that First reflects the filtered set.
            cCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", code));
            cCodes.Find();

            if (cCodes.First != null)
                return cCodes.First;

            return null;
        }

        public CountryCode GetCounty(string code, ICacheManager cacheManager)
        {
            bool wasCached = false;
            // The cache manager receives the process level, the "County" region, the code as key
            // and GetCounty as the loader; wasCached is filled in but not returned.
            return (CountryCode)cacheManager.GetCacheItem(CacheLevel.ProcessLevel, "County", code, this.GetCounty, ref wasCached);
        }
    }
}
