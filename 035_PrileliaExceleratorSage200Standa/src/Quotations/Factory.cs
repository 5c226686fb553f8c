/*
 * Supplies ExceleratorFactory with the sales quotation module, QuotationsObjectBindings, freshly
 * created on every property read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesOrder.Quotations;
using Prilelia.Sage200.SalesOrder.Server;
namespace Prilelia.Excelerator.Sage200.Standard.Quotations
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new QuotationsObjectBindings();
    }
}
