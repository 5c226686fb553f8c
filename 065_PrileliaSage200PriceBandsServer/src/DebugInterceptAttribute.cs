using System.Diagnostics;
using Castle.DynamicProxy;

namespace Prilelia.Sage200.PriceBands.Server
{
    /// <summary>
    /// Interceptor that writes each intercepted call to the debug output before running it.
    /// </summary>
    public class DebugInterceptAttribute : IInterceptor
    {
        public void Intercept(IInvocation invocation)
        {
            Debug.WriteLine(invocation.TargetType?.Name + "." + invocation.Method.Name);
            invocation.Proceed();
        }
    }
}
