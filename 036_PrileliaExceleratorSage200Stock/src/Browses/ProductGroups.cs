/*
 * Product group browse built on the shared service code-and-name browse. It hands that browse the
 * stock API's GetProductCodes method as its data source and the key "StockProductGroups".
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class ProductGroups : ServiceCodeAndNameBrowse
{
    private IStockAPI _stockAPI;

    public ProductGroups(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
        : base(stockAPI.GetProductCodes, browseExceleratorBaseParams, "StockProductGroups")
    {
        _stockAPI = stockAPI;
    }

    protected override string FormCaption => "Product Groups";
}
