/*
 * Gives ExceleratorFactory a new CustomerDeliveryAddressFactoryObjectBindings module whenever the
 * property is read.
 */
using Autofac;

namespace Prilelia.Excelerator.Sage200.Standard.CustomerDeliveryAddress
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new CustomerDeliveryAddressFactoryObjectBindings();
    }
}
