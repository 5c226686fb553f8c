/*
 * Supplies ExceleratorFactory with SalesInvoicesObjectBindings, a new instance whenever the
 * property is read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesInvoice;
using Prilelia.Sage200.SLInvoices.Server;
namespace Prilelia.Excelerator.Sage200.Standard.SLInvoices
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new SalesInvoicesObjectBindings();
    }
}
