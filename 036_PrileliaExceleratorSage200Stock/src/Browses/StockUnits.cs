/*
 * Stock unit browse that feeds the shared service code-and-name browse with the stock API's
 * GetStockUnits method and the key "StockUnits", adding only its caption.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class StockUnits : ServiceCodeAndNameBrowse
{
    public StockUnits(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
        : base(stockAPI.GetStockUnits, browseExceleratorBaseParams, "StockUnits")
    {
    }

    protected override string FormCaption => "Stock Units";
}
