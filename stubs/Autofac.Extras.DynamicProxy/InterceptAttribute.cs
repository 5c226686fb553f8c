// Stand-in for Autofac.Extras.DynamicProxy (not served): names an interceptor service on a class.
using System;
using Autofac.Core;

namespace Autofac.Extras.DynamicProxy
{
    /// <summary>
    /// On a component's class: when the component is registered with EnableInterfaceInterceptors,
    /// the interceptor resolved as this service wraps it.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = true)]
    public partial class InterceptAttribute : Attribute
    {
        public InterceptAttribute(Type interceptorServiceType)
        {
            InterceptorService = new TypedService(interceptorServiceType);
        }

        public Service InterceptorService { get; }
    }
}
