/*
 * Points ExceleratorFactory at the Customers module in the parent namespace.
 */
using Autofac;

namespace Prilelia.Excelerator.Sage200.Standard.Customers
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new CustomersObjectBindings();
    }
}
