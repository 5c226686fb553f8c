// Stand-in for Autofac.Extras.AggregateService (not served): answers an aggregate's property
// reads from the lifetime scope it was resolved in.
using System;
using System.Collections.Generic;
using Castle.DynamicProxy;

namespace Autofac.Extras.AggregateService
{
    /// <summary>
    /// A property read resolves the property's type each time it is read, unless a value was set
    /// on it, which is then returned instead.
    /// </summary>
    public partial class ResolvingInterceptor : IInterceptor
    {
        private readonly ILifetimeScope _scope;
        private readonly Dictionary<(string, Type), object> _setValues = new Dictionary<(string, Type), object>();

        public ResolvingInterceptor(ILifetimeScope scope)
        {
            _scope = scope ?? throw new ArgumentNullException(nameof(scope));
        }

        public void Intercept(IInvocation invocation)
        {
            var method = invocation.Method;
            if (method.IsSpecialName && method.Name.StartsWith("get_", StringComparison.Ordinal) && invocation.Arguments.Length == 0)
            {
                var key = (method.Name.Substring(4), method.ReturnType);
                invocation.ReturnValue = _setValues.TryGetValue(key, out var value) ? value : _scope.Resolve(method.ReturnType);
            }
            else if (method.IsSpecialName && method.Name.StartsWith("set_", StringComparison.Ordinal) && invocation.Arguments.Length == 1)
            {
                _setValues[(method.Name.Substring(4), method.GetParameters()[0].ParameterType)] = invocation.Arguments[0];
            }
            else
            {
                throw new NotSupportedException($"An aggregate service answers properties only, not {method.Name}.");
            }
        }
    }
}
