using Prilelia.Excelerator.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Browses.BaseBrowses
{
    /// <summary>
    /// The sales order browse (and the quotation and return browses built on it).
    /// </summary>
    public interface ISalesOrderBrowse : IOrder
    {
    }
}
