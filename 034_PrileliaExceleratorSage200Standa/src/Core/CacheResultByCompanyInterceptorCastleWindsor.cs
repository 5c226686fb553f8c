using System;
using Castle.DynamicProxy;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Ric.CastleInterception;
using Prilelia.Sage200.Types.Attributes;

namespace Prilelia.Excelerator.Sage200.Standard.Core
{
    /// <summary>
    /// Caches the results of API methods marked CacheResultByCompanyAttribute for the current
    /// company; a method marked ClearCompanyCacheAttribute empties that cache first. The Castle
    /// twin of CacheResultByCompanyInterceptor, with the same cache key.
    /// </summary>
    public class CacheResultByCompanyInterceptorCastleWindsor : AttributeInterceptorBase
    {
        private readonly IThisCompanyCacheProvider _thisCompanyCacheProvider;
        private readonly ICacheKeyBuilder _cacheKeyBuilder;

        public CacheResultByCompanyInterceptorCastleWindsor(IThisCompanyCacheProvider thisCompanyCacheProvider, ICacheKeyBuilder cacheKeyBuilder)
        {
            _thisCompanyCacheProvider = thisCompanyCacheProvider ?? throw new ArgumentNullException(nameof(thisCompanyCacheProvider));
            _cacheKeyBuilder = cacheKeyBuilder;
        }

        protected override Type Attribute => typeof(CacheResultByCompanyAttribute);

        public override void Intercept(IInvocation invocation)
        {
            var method = invocation.MethodInvocationTarget ?? invocation.Method;
            if (!CheckForAttribute(method))
            {
                if (method.IsDefined(typeof(ClearCompanyCacheAttribute), false))
                {
                    _thisCompanyCacheProvider.Clear();
                }
                invocation.Proceed();
                return;
            }

            var cacheKey = (invocation.TargetType ?? method.DeclaringType).Name + "-" + method.Name + _cacheKeyBuilder?.Build(invocation);
            // Each argument adds "|", the length of its text, ":" and the text, or "|-" for null,
            // so different arguments never join to the same key.
            foreach (var argument in invocation.Arguments)
            {
                var text = argument?.ToString() ?? string.Empty;
                cacheKey += argument == null ? "|-" : "|" + text.Length + ":" + text;
            }

            var existing = _thisCompanyCacheProvider.GetIfExists(cacheKey);
            if (existing != null)
            {
                invocation.ReturnValue = existing;
                return;
            }
            invocation.Proceed();
            // Nothing is never stored, so such calls run again every time.
            if (invocation.ReturnValue != null)
            {
                _thisCompanyCacheProvider.Add(cacheKey, invocation.ReturnValue);
            }
        }
    }
}
