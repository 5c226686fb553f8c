// Stand-in for Autofac.Events (not served): the call that turns eventing on for a container.
namespace Autofac.Events
{
    public static partial class RegistrationExtensions
    {
        /// <summary>
        /// Registers an IEventPublisher per lifetime scope; each publishes to the handlers that its
        /// own scope resolves (those registered there and in its parents).
        /// </summary>
        public static void RegisterEventing(this ContainerBuilder builder)
        {
            builder.Register(c => new EventPublisher(c.Resolve<ILifetimeScope>()))
                .As<IEventPublisher>()
                .InstancePerLifetimeScope();
        }
    }
}
