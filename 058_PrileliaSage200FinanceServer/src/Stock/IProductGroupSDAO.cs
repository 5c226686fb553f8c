/*
 * Lists product codes as code-and-name pairs and returns a Sage product group by code, optionally
 * through a caller-supplied ICacheManager.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Finance.Server.Stock {
    public interface IProductGroupSDAO {
        List<CodeAndNameDTO> GetProductCodes();
        ProductGroup GetProductGroup(string productGroupCode);
        ProductGroup GetProductGroup(string productGroupCode, ICacheManager cacheManager);
    }
}
