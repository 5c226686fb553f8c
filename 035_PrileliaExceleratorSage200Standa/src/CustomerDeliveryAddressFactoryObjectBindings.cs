/*
 * Combines the delivery address Excelerator module with the shared client and standard modules.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.CustomerDeliveryAddress;
using Prilelia.Sage200.CustomerDeliveryAddress.Server;


namespace Prilelia.Excelerator.Sage200.Standard
{
    public class CustomerDeliveryAddressFactoryObjectBindings : Module
    {

        /// <summary>
        /// If modules register the same service, Autofac resolves the last registration by default,
        /// so StandardObjectBindings, added last here, wins any such overlap.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new CustomerDeliveryAddressObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
            
        }

    }
}
