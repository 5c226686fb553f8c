using System;
using System.Reflection;
using Castle.DynamicProxy;

namespace Prilelia.Ric.CastleInterception
{
    /// <summary>
    /// Base for Castle interceptors that act only on methods carrying the attribute given by
    /// Attribute; the Castle counterpart of SpringAttributeInterceptor. The attribute is looked
    /// for on the method of the class the proxy calls, where the APIs put it.
    /// </summary>
    public abstract class AttributeInterceptorBase : IInterceptor
    {
        protected abstract Type Attribute { get; }

        protected virtual bool Inherit => false;

        protected bool CheckForAttribute(MethodInfo method)
        {
            return method.IsDefined(Attribute, Inherit);
        }

        public abstract void Intercept(IInvocation invocation);
    }
}
