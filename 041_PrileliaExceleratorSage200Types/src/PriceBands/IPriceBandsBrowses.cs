using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Types.PriceBands
{
    /// <summary>
    /// The stock item picker of the price band download wizard and side-by-side description ranges.
    /// </summary>
    public interface IPriceBandsStockBrowse : IBrowse
    {
    }

    /// <summary>
    /// The price band picker of the list layout's name range.
    /// </summary>
    public interface IPriceBandsBrowseByList : IBrowse
    {
    }

    /// <summary>
    /// The price band picker of the side-by-side name ranges.
    /// </summary>
    public interface IPriceBandsBrowseSideBySide : IBrowse
    {
    }

    /// <summary>
    /// The price band type picker (Universal or Limited).
    /// </summary>
    public interface IPriceBandTypes : IBrowse
    {
    }

    /// <summary>
    /// The picker of how a new price band's starting prices are set.
    /// </summary>
    public interface ISetStartingPricesBrowse : IBrowse
    {
    }

    /// <summary>
    /// The picker of the price band whose prices a new band copies.
    /// </summary>
    public interface ICopyFromPriceBandsBrowse : IBrowse
    {
    }

    /// <summary>
    /// The currency picker of the price band ranges.
    /// </summary>
    public interface ICurrenciesBrowse : IBrowse
    {
    }
}
