using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

/// <summary>
/// Product groups browse. Its data source comes from the base class.
/// </summary>
public class ProductGroups : ServiceCodeAndNameBrowse
{
    private IStockAPI _stockAPI;

    protected override string FormCaption => "Product Groups";
}
