using System.Linq;
using Castle.DynamicProxy;

namespace Prilelia.Excelerator.Sage200.Standard
{
    /// <summary>
    /// The part of a cached call's key that its method name and arguments leave out.
    /// </summary>
    public interface ICacheKeyBuilder
    {
        string Build(IInvocation invocation);
    }

    /// <summary>
    /// Keeps the results of a generic method apart per type argument (GetList&lt;A&gt; and
    /// GetList&lt;B&gt; share name and arguments).
    /// </summary>
    public class CacheKeyBuilder : ICacheKeyBuilder
    {
        public string Build(IInvocation invocation)
        {
            var typeArguments = invocation.GenericArguments;
            return typeArguments == null || typeArguments.Length == 0 ? string.Empty : "<" + string.Join(",", typeArguments.Select(x => x.FullName)) + ">";
        }
    }
}
