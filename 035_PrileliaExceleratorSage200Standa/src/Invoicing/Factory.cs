/*
 * Supplies ExceleratorFactory with the invoicing module, constructing a new one each time the
 * property is read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Invoicing;
using Prilelia.Sage200.Invoicing.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Invoicing
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new InvoicingFactoryObjectBindings();
    }
}
