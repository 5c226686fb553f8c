/*
 * Adds interceptors to component registrations. Each interface key in Aspects that a registered
 * type implements contributes its interceptor types. These are stored as typed services in the
 * registration metadata, under the key that Autofac's dynamic proxy support reads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Core;
using Autofac.Core.Registration;

namespace Prilelia.Excelerator
{
    public abstract class AspectSupportModuleBase : Module
    {
        private const string InterceptorsPropertyName = "Autofac.Extras.DynamicProxy.RegistrationExtensions.InterceptorsPropertyName";

        protected abstract Dictionary<Type, List<Type>> Aspects { get; }

        protected override void AttachToComponentRegistration(IComponentRegistryBuilder componentRegistry, IComponentRegistration registration)
        {
            Type type = registration.Activator.LimitType;
            if (type == null)
            {
                return;
            }

            KeyValuePair<Type, List<Type>>[] interceptors = Aspects.ToArray();
            if (interceptors.Length == 0)
            {
                return;
            }

            List<Type> aspectTypes = new List<Type>();

            foreach (KeyValuePair<Type, List<Type>> aspect in interceptors)
            {
                // Keys are checked against every interface the type implements, inherited ones
                // included, so a class used as a key never matches. For example, a type
                // implementing A, with A mapped to X and Y, gets X and Y.
                if (type.GetInterfaces().Contains(aspect.Key))
                {
                    aspectTypes.AddRange(aspect.Value);
                }
            }

            if (aspectTypes.Count == 0)
            {
                return;
            }

            IEnumerable<TypedService> svc = aspectTypes.Select(x => new TypedService(x));

            // Interceptors already in the metadata are kept ahead of the new ones, and repeats are
            // removed.
            if (registration.Metadata.TryGetValue(InterceptorsPropertyName, out object metadata))
            {
                registration.Metadata[InterceptorsPropertyName] = ((IEnumerable<Service>)metadata).Concat(svc).Distinct();
            }
            else
            {
                registration.Metadata.Add(InterceptorsPropertyName, svc);
            }
        }
    }
}
