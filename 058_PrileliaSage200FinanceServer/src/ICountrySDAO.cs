using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SystemManager;

namespace Prilelia.Sage200.Finance.Server
{
    public interface ICountrySDAO : ISageBaseDAO
    {
        List<CodeAndNameDTO> GetCountries();

        /// <summary>
        /// Takes a country code and returns the Sage CountryCode.
        /// </summary>
        CountryCode GetCounty(string code);

        /// <summary>
        /// This method usually will be getting used in case of auto code generation (like auto generation of Customer, Supplier code)
        /// as by default cache will not get return, so we need to pass the cache refernce explicitly.
        /// </summary>
        CountryCode GetCounty(string code, ICacheManager cacheManager);
    }
}
