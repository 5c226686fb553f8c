using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Types.Interfaces
{
    /// <summary>
    /// The main browse of an order module (sales or purchase orders, returns, quotations,
    /// invoices): the document number lookup, and the order download when IsDownload is set.
    /// </summary>
    public interface IOrder : IBrowse, IBrowseExcelerator
    {
    }
}
