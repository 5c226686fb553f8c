/*
 * Hands ExceleratorFactory this namespace's StockObjectBindings, which shadows the imported type
 * of that name.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Stock;
using Prilelia.Sage200.Stock.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Stock
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new StockObjectBindings();
    }
}
