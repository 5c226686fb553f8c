using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.PriceBands;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    /// <summary>
    /// The lookups that PriceBandsAddBrowseObjects attaches to the price band ranges, each resolved
    /// from the module's scope when read.
    /// </summary>
    public interface IPriceBandsAddBrowseObjectsParams : IS200AddBrowseObjectsParams
    {
        IPriceBandTypes PriceBandTypesBrowse { get; }
        ISetStartingPricesBrowse SetStartingPricesBrowse { get; }
        ICopyFromPriceBandsBrowse CopyFromPriceBandsBrowse { get; }
        ICurrenciesBrowse CurrenciesBrowse { get; }
        IPriceBandsBrowseByList PriceBandsBrowseByList { get; }
        IStockCodeBrowseList StockCodeBrowseList { get; }
        IStockCodeBrowse StockCodeBrowse { get; }
        IPriceBandsStockBrowse PriceBandsStockBrowse { get; }
        IPriceBandsBrowseSideBySide PriceBandsBrowseSideBySide { get; }
    }
}
