/*
 * Offers warehouses for the stock item on the current spreadsheet row. It reads that row's stock
 * code and asks the stock API for that item. If no item comes back, it falls back to the full
 * warehouse list from the browse services; otherwise it lists only the item's default warehouses.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Stock.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class DefaultWarehouses : Warehouse
{
    private readonly IStockAPI _stockAPI;

    public DefaultWarehouses(IStockAPI stockAPI, ISTBrowseServices stBrowseServices, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(stBrowseServices, browseExceleratorBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override IList<CodeAndNameDTO> GetData()
    {
        string stockCode = Conversions.ToString(SpreadsheetIOAPI.GetValue<Prilelia.Sage200.Finance.Server.Types.StockDto>(Index, x => x.Code));
        // A missing code becomes an empty string, so neither the lookup list nor
        // GetDefaultWarehouses receives null.
        if (stockCode == null)
        {
            stockCode = string.Empty;
        }

        var stockCodes = new List<string> { stockCode };
        // The lookup takes a list of object codes, so the single code is boxed through
        // Cast<object>. Only the count of the result is used.
        var noAssociatedWarehouses = _stockAPI.GetStockItem(new Prilelia.Sage200.Types.Browse.MasterDataServiceArgs { GetTheseCodes = stockCodes.Cast<object>().ToList(), DownloadOptions = null }).Count == 0;
        if (noAssociatedWarehouses)
        {
            return StBrowseServices.GetWarehouses();
        }

        return _stockAPI.GetDefaultWarehouses(stockCode);
    }
}
