// Stand-in for Spring.NET (Spring.Aop): the AOP Alliance interfaces (AopAlliance.Aop,
// AopAlliance.Intercept) that interceptors implement.
using System;
using System.Reflection;

namespace AopAlliance.Aop
{
    /// <summary>Marker of every kind of advice.</summary>
    public partial interface IAdvice { }
}

namespace AopAlliance.Intercept
{
    public partial interface IInterceptor : AopAlliance.Aop.IAdvice { }

    /// <summary>Around advice: it decides whether and when the call goes on (Proceed).</summary>
    public partial interface IMethodInterceptor : IInterceptor
    {
        object Invoke(IMethodInvocation invocation);
    }

    public partial interface IJoinpoint
    {
        object Proceed();
        object This { get; }
        MemberInfo StaticPart { get; }
    }

    public partial interface IInvocation : IJoinpoint
    {
        object[] Arguments { get; }
    }

    /// <summary>One intercepted call: the method, its arguments, the target and the rest of the chain.</summary>
    public partial interface IMethodInvocation : IInvocation
    {
        MethodInfo Method { get; }
        object Target { get; }
        Type TargetType { get; }
    }
}

