using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Types.PriceBands
{
    /// <summary>
    /// The stock item picker of the price band sheets (code and description ranges).
    /// </summary>
    public interface IStockCodeBrowse : IBrowse
    {
    }

    /// <summary>
    /// The stock item picker of the price band lines, which fills a list of items.
    /// </summary>
    public interface IStockCodeBrowseList : IStockCodeBrowse
    {
    }
}
