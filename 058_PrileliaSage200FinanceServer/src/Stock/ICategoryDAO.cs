/*
 * Stock category lookups return category values by category name, and categories by product group
 * or by stock code. Both of the latter come with and without a caller-supplied ICacheManager.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.Stock;

namespace Prilelia.Sage200.Finance.Server.Stock
{
	public interface ICategoryDAO
	{
		List<CategoryValueDTO> CategoryValues(string categoryName);
		List<CategoryDTO> GetCategoriesByProductGroup(string productGroupCode);
		List<CategoryDTO> GetCategoriesByProductGroup(string productGroupCode, ICacheManager cacheManager);
		List<CategoryDTO> GetCategoriesByStockCode(string code);
		List<CategoryDTO> GetCategoriesByStockCode(string code, ICacheManager cacheManager);
	}
}
