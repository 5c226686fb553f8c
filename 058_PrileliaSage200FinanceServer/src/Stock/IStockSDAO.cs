/*
 * Stock data access browses stock items in full, by a list of codes, by product group, by
 * warehouse, or by group and warehouse together. It also lists groups, units and label printing
 * options, and returns Sage stock items and units.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Finance.Server.Stock
{
	public interface IStockSDAO : ISageBaseDAO
	{
		List<StockBrowseDTO> Stocks();
		StockBrowseDTO Stock(string code);
		List<CodeAndNameDTO> GetProductGroups();
		List<CodeAndNameDTO> GetStockUnits();
		List<CodeAndNameDTO> GetLabelPrintingOptions();
		StockItem GetStockItem(string code);
		/// <summary>
		/// This overload narrows the unit list to one stock code, while the parameterless overload
		/// applies no filter.
		/// </summary>
		List<CodeAndNameDTO> GetStockUnits(string stockCode);
		List<StockBrowseDTO> GetStockItemDescription(List<string> codes);
		/// <summary>
		/// All three filtered browse methods take ignoreInActiveProducts alongside their group or
		/// warehouse filters.
		/// </summary>
		List<StockBrowseDTO> GetStockItemsByProductGroup(string productGroup, bool ignoreInActiveProducts);
		List<StockBrowseDTO> GetStockItemsByWarehouse(string warehouseName, bool ignoreInActiveProducts);
		List<StockBrowseDTO> GetStockItemsByProductGroupAndWarehouse(string productGroup, string warehouseName, bool ignoreInActiveProducts);
		List<object> StockByFieldsAsObjects(BrowseGetDataArgs dataArgs);
		Unit GetSageStockUnit(string unitName, ICacheManager cacheManager);
	}
}
