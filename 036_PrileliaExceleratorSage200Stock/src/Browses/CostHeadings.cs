/*
 * Lists cost headings in a code-and-name browse titled "Cost Headings". The items are loaded from
 * the stock API given at construction, which must be non-null.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class CostHeadings : CodeAndNameItemsBrowseNew
{
    private readonly IStockAPI _stockAPI;

    public CostHeadings(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override string FormCaption => "Cost Headings";

    public IStockAPI StockAPI { get; set; }

    protected override IList<CodeAndNameDTO> GetData()
    {
        // The stock API's result is returned as it comes, with no filtering or sorting here.
        return _stockAPI.GetCostHeadings();
    }
}
