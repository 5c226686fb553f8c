/*
 * Autofac module that registers an aggregate implementation of the base service interface, and
 * registers the Sage 200 UI class as the handler for client UI events and validation warning
 * events.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using Autofac;
    using Autofac.Extras.AggregateService;
    using Autofac.Events;
    using Prilelia.Excelerator.Sage200.Finance;
    using Prilelia.Excelerator.Sage200.Types.Interfaces;
    using Prilelia.Excelerator.Sage200.UI;
    using Prilelia.Excelerator.Types.Configuration;
    using Prilelia.Excelerator.Types.Events;
    using Prilelia.DTO.Base.Core;
    using Prilelia.DTO.Base.Events;

    public class FinanceObjectBindings : Autofac.Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();

            // IfNotRegistered checks only the validation-warning handler service, so if another
            // handler for it is registered first, the UI class is skipped for both services.
            builder.RegisterType<Sage200ExceleratorUI>().As<IHandleEvent<IClientUIEvent>>().As<IHandleEvent<ValidationWarningEvent>>().IfNotRegistered(typeof(IHandleEvent<ValidationWarningEvent>));
        }
    }
}
