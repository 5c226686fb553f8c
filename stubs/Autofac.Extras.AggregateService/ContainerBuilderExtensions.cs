// Stand-in for Autofac.Extras.AggregateService (not served): registers an interface of service
// properties as a generated object that reads each property from the container.
using System;
using Castle.DynamicProxy;

namespace Autofac.Extras.AggregateService
{
    public static partial class ContainerBuilderExtensions
    {
        private static readonly ProxyGenerator Generator = new ProxyGenerator();

        public static void RegisterAggregateService<TInterface>(this ContainerBuilder builder)
            where TInterface : class
        {
            if (builder == null) throw new ArgumentNullException(nameof(builder));
            if (!typeof(TInterface).IsInterface)
            {
                throw new ArgumentException($"{typeof(TInterface)} is not an interface.", nameof(TInterface));
            }

            builder.Register(c => Generator.CreateInterfaceProxyWithoutTarget<TInterface>(
                    new ResolvingInterceptor(c.Resolve<ILifetimeScope>())))
                .As<TInterface>()
                .InstancePerDependency();
        }
    }
}
