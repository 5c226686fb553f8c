// Stand-in for Autofac.Extras.DynamicProxy (not served): wraps a component, on activation, in a
// Castle DynamicProxy over its interface services, with the interceptors that its registration
// lists in its metadata (and that its class names with InterceptAttribute).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Autofac.Builder;
using Autofac.Core;
using Autofac.Core.Resolving.Pipeline;
using Castle.DynamicProxy;

namespace Autofac.Extras.DynamicProxy
{
    public static partial class RegistrationExtensions
    {
        /// <summary>
        /// The metadata key under which a registration lists its interceptor services
        /// (an IEnumerable of Service), as modules attaching aspects write it.
        /// </summary>
        public static readonly string InterceptorsPropertyName = typeof(RegistrationExtensions).FullName + ".InterceptorsPropertyName";

        private static readonly ProxyGenerator Generator = new ProxyGenerator();

        public static IRegistrationBuilder<TLimit, TActivatorData, TRegistrationStyle> EnableInterfaceInterceptors<TLimit, TActivatorData, TRegistrationStyle>(
            this IRegistrationBuilder<TLimit, TActivatorData, TRegistrationStyle> registration)
        {
            if (registration == null) throw new ArgumentNullException(nameof(registration));

            // The proxy replaces the instance after activation; it need not be a TLimit.
            registration.ConfigurePipeline(pipeline => pipeline.Use(PipelinePhase.Activation, MiddlewareInsertionMode.StartOfPhase, (ctxt, next) =>
            {
                next(ctxt);
                // Read at activation: modules may add interceptors to the metadata after this call.
                var interceptorServices = InterceptorServices(ctxt.Registration).ToArray();
                if (interceptorServices.Length == 0)
                {
                    return;
                }

                var interfaces = ctxt.Registration.Services.OfType<IServiceWithType>()
                    .Select(s => s.ServiceType)
                    .Where(t => t.IsInterface)
                    .Distinct()
                    .ToArray();
                if (interfaces.Length == 0)
                {
                    throw new InvalidOperationException(
                        $"{ctxt.Registration.Activator.LimitType} can only be intercepted through interface services.");
                }

                var interceptors = interceptorServices
                    .Select(s => (IInterceptor)ctxt.ResolveService(s))
                    .ToArray();

                ctxt.Instance = Generator.CreateInterfaceProxyWithTarget(
                    interfaces[0], interfaces.Skip(1).ToArray(), ctxt.Instance, interceptors);
            }));

            return registration;
        }

        private static IEnumerable<Service> InterceptorServices(IComponentRegistration component)
        {
            var services = new List<Service>();
            if (component.Metadata.TryGetValue(InterceptorsPropertyName, out var listed) && listed is IEnumerable<Service> listedServices)
            {
                services.AddRange(listedServices);
            }
            services.AddRange(component.Activator.LimitType.GetCustomAttributes<InterceptAttribute>(true)
                .Select(a => a.InterceptorService));
            return services.Distinct();
        }
    }
}
