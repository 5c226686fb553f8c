/*
 * Hands ExceleratorFactory a new ReturnsObjectBindings module for sales returns on each property
 * read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesOrder.Returns;
using Prilelia.Sage200.SalesOrder.Server;
namespace Prilelia.Excelerator.Sage200.Standard.Returns
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new ReturnsObjectBindings();
    }
}
