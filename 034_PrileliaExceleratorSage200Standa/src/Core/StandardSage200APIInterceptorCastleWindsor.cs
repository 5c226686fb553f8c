using System;
using Castle.DynamicProxy;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Standard.Core
{
    /// <summary>
    /// Opens the connection to Sage 200 before every call of a Sage 200 API; the Castle twin of
    /// StandardSage200APIAdvice.
    /// </summary>
    public class StandardSage200APIInterceptorCastleWindsor : IInterceptor
    {
        private readonly IConnectionProvider _connectionProvider;

        public StandardSage200APIInterceptorCastleWindsor(IConnectionProvider connectionProvider)
        {
            _connectionProvider = connectionProvider ?? throw new ArgumentNullException(nameof(connectionProvider));
        }

        public void Intercept(IInvocation invocation)
        {
            _connectionProvider.OpenConnection();
            invocation.Proceed();
        }
    }
}
