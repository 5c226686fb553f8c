/*
 * Supplies ExceleratorFactory with this namespace's StockTransferObjectBindings, which takes
 * precedence over the imported class of that name.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.StockTransfers;
using Prilelia.Sage200.StockTransfers.Server;

namespace Prilelia.Excelerator.Sage200.Standard.StockTransfers
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new StockTransferObjectBindings();
    }
}
