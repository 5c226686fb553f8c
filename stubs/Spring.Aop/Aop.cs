// Stand-in for Spring.NET (Spring.Aop): advice and advisor types (Spring.Aop, Spring.Aop.Support),
// proxy creation (Spring.Aop.Framework) and auto-proxying (Spring.Aop.Framework.AutoProxy), built on
// Castle.Core's DynamicProxy.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using AopAlliance.Aop;
using AopAlliance.Intercept;
using Spring.Core.TypeResolution;
using Spring.Objects.Factory;
using Spring.Objects.Factory.Config;

namespace Spring.Aop
{
    public partial interface IBeforeAdvice : IAdvice { }

    /// <summary>Runs before the advised method.</summary>
    public partial interface IMethodBeforeAdvice : IBeforeAdvice
    {
        /// <summary>
        /// Advice and advisor types, a proxy factory built on Castle DynamicProxy, and auto-proxy
        /// creators that wrap objects once the object factory has initialised them. A proxy from
        /// ProxyFactory hands each call to AdvisedInterceptor. That interceptor keeps the advisors
        /// whose pointcut matches the method on the target's type and wraps before and
        /// after-returning advice as interceptors. It then runs them in order through
        /// ReflectiveMethodInvocation, which ends by invoking the target by reflection and
        /// rethrowing the target's own exception. ProxyFactoryObject builds its proxy from
        /// configured object names. The auto-proxy creators choose advisors either by object name
        /// or by asking each factory advisor whether it matches any of the object's methods.
        /// </summary>
        void Before(MethodInfo method, object[] args, object target);
    }

    public partial interface IAfterReturningAdvice : IAdvice
    {
        void AfterReturning(object returnValue, MethodInfo method, object[] args, object target);
    }

    /// <summary>Which methods an advice applies to.</summary>
    public partial interface IPointcut
    {
        bool Matches(MethodInfo method, Type targetType);
    }

    public partial interface IAdvisor
    {
        IAdvice Advice { get; }
    }

    public partial interface IPointcutAdvisor : IAdvisor
    {
        IPointcut Pointcut { get; }
    }
}

namespace Spring.Aop.Support
{
    /// <summary>An advice applied to every method, or to those its pointcut matches.</summary>
    public partial class DefaultPointcutAdvisor : IPointcutAdvisor
    {
        public DefaultPointcutAdvisor() { }
        public DefaultPointcutAdvisor(IAdvice advice) { Advice = advice; }
        public DefaultPointcutAdvisor(IPointcut pointcut, IAdvice advice) { Pointcut = pointcut; Advice = advice; }

        public IAdvice Advice { get; set; }
        public IPointcut Pointcut { get; set; } = TruePointcut.Instance;
    }

    public sealed class TruePointcut : IPointcut
    {
        public static readonly TruePointcut Instance = new TruePointcut();
        public bool Matches(MethodInfo method, Type targetType) => true;
    }

    /// <summary>
    /// Matches methods that carry the attribute, on the method itself, on the interface method it
    /// implements or on the target's implementation of it.
    /// </summary>
    public partial class AttributeMatchMethodPointcut : IPointcut
    {
        public AttributeMatchMethodPointcut() { }
        public AttributeMatchMethodPointcut(Type attribute) { Attribute = attribute; }

        public Type Attribute { get; set; }
        public bool Inherit { get; set; } = true;

        public bool Matches(MethodInfo method, Type targetType)
        {
            return AttributeLookup.Find(Attribute, method, targetType, Inherit).Length > 0;
        }
    }

    public partial class AttributeMatchMethodPointcutAdvisor : DefaultPointcutAdvisor
    {
        private readonly AttributeMatchMethodPointcut _pointcut = new AttributeMatchMethodPointcut();

        public AttributeMatchMethodPointcutAdvisor() { Pointcut = _pointcut; }
        public AttributeMatchMethodPointcutAdvisor(Type attribute, IAdvice advice) : this()
        {
            Attribute = attribute;
            Advice = advice;
        }

        public Type Attribute { get => _pointcut.Attribute; set => _pointcut.Attribute = value; }
        public bool Inherit { get => _pointcut.Inherit; set => _pointcut.Inherit = value; }
    }

    /// <summary>Finds attributes of a proxied method on the method, its interface declaration and its implementation.</summary>
    public static partial class AttributeLookup
    {
        public static Attribute[] Find(Type attributeType, MethodInfo method, Type targetType, bool inherit)
        {
            var found = new List<Attribute>();
            foreach (MethodInfo candidate in Related(method, targetType))
            {
                found.AddRange(candidate.GetCustomAttributes(attributeType, inherit).Cast<Attribute>());
            }
            return found.Distinct().ToArray();
        }

        /// <summary>The method, the target's implementation of it, and the interface methods that implementation implements.</summary>
        public static IEnumerable<MethodInfo> Related(MethodInfo method, Type targetType)
        {
            var result = new List<MethodInfo> { method };
            MethodInfo implementation = Implementation(method, targetType);
            if (implementation != null && implementation != method) result.Add(implementation);
            if (targetType != null && implementation != null)
            {
                foreach (Type iface in targetType.GetInterfaces())
                {
                    InterfaceMapping map = targetType.GetInterfaceMap(iface);
                    for (int i = 0; i < map.TargetMethods.Length; i++)
                    {
                        if (map.TargetMethods[i] == implementation && !result.Contains(map.InterfaceMethods[i])) result.Add(map.InterfaceMethods[i]);
                    }
                }
            }
            return result;
        }

        public static MethodInfo Implementation(MethodInfo method, Type targetType)
        {
            if (targetType == null || method.DeclaringType == null) return method;
            if (method.DeclaringType.IsInterface && method.DeclaringType.IsAssignableFrom(targetType) && !targetType.IsInterface)
            {
                InterfaceMapping map = targetType.GetInterfaceMap(method.DeclaringType);
                int index = Array.IndexOf(map.InterfaceMethods, method);
                return index >= 0 ? map.TargetMethods[index] : method;
            }
            return method;
        }
    }
}

namespace Spring.Aop.Framework
{
    using Spring.Aop.Support;

    /// <summary>
    /// Makes a proxy of a target that runs the advice of its advisors around each call. The proxy
    /// implements the given interfaces (by default all the target's interfaces); a target with no
    /// interfaces, or ProxyTargetType, gives a subclass proxy, which advises only Overridable methods.
    /// </summary>
    public partial class ProxyFactory
    {
        private static readonly Castle.DynamicProxy.ProxyGenerator Generator = new Castle.DynamicProxy.ProxyGenerator();
        private readonly List<IAdvisor> _advisors = new List<IAdvisor>();
        private readonly List<Type> _interfaces = new List<Type>();

        public ProxyFactory() { }

        public ProxyFactory(object target) { Target = target; }

        public ProxyFactory(Type[] interfaces) { foreach (Type i in interfaces) AddInterface(i); }

        public object Target { get; set; }
        public bool ProxyTargetType { get; set; }
        public IList<IAdvisor> Advisors => _advisors;
        public Type[] Interfaces => _interfaces.ToArray();

        public void AddInterface(Type intf)
        {
            if (!intf.IsInterface) throw new ArgumentException(intf + " is not an interface.");
            if (!_interfaces.Contains(intf)) _interfaces.Add(intf);
        }

        public void AddAdvice(IAdvice advice) => _advisors.Add(new DefaultPointcutAdvisor(advice));

        public void AddAdvisor(IAdvisor advisor) => _advisors.Add(advisor);

        public object GetProxy()
        {
            if (Target == null) throw new InvalidOperationException("The proxy factory has no target.");
            var interceptor = new AdvisedInterceptor(Target, _advisors.ToArray());
            Type[] interfaces = _interfaces.Count > 0 ? _interfaces.ToArray() : Target.GetType().GetInterfaces().Where(i => i.IsPublic || i.IsNestedPublic).ToArray();
            if (!ProxyTargetType && interfaces.Length > 0)
            {
                // A WCF channel is a remoting proxy whose type is the interface itself: the calls
                // go to it through the interceptor.
                if (System.Runtime.Remoting.RemotingServices.IsTransparentProxy(Target))
                    return Generator.CreateInterfaceProxyWithoutTarget(interfaces[0], interfaces.Skip(1).ToArray(), interceptor);
                return Generator.CreateInterfaceProxyWithTarget(interfaces[0], interfaces.Skip(1).ToArray(), Target, interceptor);
            }
            return Generator.CreateClassProxyWithTarget(Target.GetType(), interfaces, Target, interceptor);
        }
    }

    /// <summary>Runs the matching advice of one call in order, then the target.</summary>
    internal sealed class AdvisedInterceptor : Castle.DynamicProxy.IInterceptor
    {
        private readonly object _target;
        private readonly IAdvisor[] _advisors;

        public AdvisedInterceptor(object target, IAdvisor[] advisors)
        {
            _target = target;
            _advisors = advisors;
        }

        public void Intercept(Castle.DynamicProxy.IInvocation invocation)
        {
            var chain = new List<IMethodInterceptor>();
            foreach (IAdvisor advisor in _advisors)
            {
                if (advisor is IPointcutAdvisor pa && pa.Pointcut != null && !pa.Pointcut.Matches(invocation.Method, _target.GetType())) continue;
                switch (advisor.Advice)
                {
                    case IMethodInterceptor around: chain.Add(around); break;
                    case IMethodBeforeAdvice before: chain.Add(new BeforeAdviceInterceptor(before)); break;
                    case IAfterReturningAdvice after: chain.Add(new AfterReturningAdviceInterceptor(after)); break;
                    // Only around, before and after-returning advice are handled in this stub, so
                    // any other advice fails the call with NotSupportedException, unlike
                    // Spring.NET, which also supports throws advice.
                    default: throw new NotSupportedException("Advice of type " + advisor.Advice?.GetType() + " is not supported.");
                }
            }
            invocation.ReturnValue = new ReflectiveMethodInvocation(invocation, _target, chain).Proceed();
        }
    }

    internal sealed class ReflectiveMethodInvocation : IMethodInvocation
    {
        private readonly Castle.DynamicProxy.IInvocation _invocation;
        private readonly List<IMethodInterceptor> _chain;
        private int _index;

        public ReflectiveMethodInvocation(Castle.DynamicProxy.IInvocation invocation, object target, List<IMethodInterceptor> chain)
        {
            _invocation = invocation;
            _chain = chain;
            Target = target;
        }

        public MethodInfo Method => _invocation.Method;
        public object[] Arguments => _invocation.Arguments;
        public object This => _invocation.Proxy;
        public object Target { get; }
        public Type TargetType => Target.GetType();
        public MemberInfo StaticPart => _invocation.Method;

        public object Proceed()
        {
            if (_index < _chain.Count)
            {
                return _chain[_index++].Invoke(this);
            }
            try
            {
                return (_invocation.MethodInvocationTarget ?? _invocation.Method).Invoke(Target, _invocation.Arguments);
            }
            catch (TargetInvocationException e) when (e.InnerException != null)
            {
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                throw;
            }
        }
    }

    internal sealed class BeforeAdviceInterceptor : IMethodInterceptor
    {
        private readonly IMethodBeforeAdvice _advice;
        public BeforeAdviceInterceptor(IMethodBeforeAdvice advice) { _advice = advice; }

        public object Invoke(IMethodInvocation invocation)
        {
            _advice.Before(invocation.Method, invocation.Arguments, invocation.Target);
            return invocation.Proceed();
        }
    }

    internal sealed class AfterReturningAdviceInterceptor : IMethodInterceptor
    {
        private readonly IAfterReturningAdvice _advice;
        public AfterReturningAdviceInterceptor(IAfterReturningAdvice advice) { _advice = advice; }

        public object Invoke(IMethodInvocation invocation)
        {
            object result = invocation.Proceed();
            _advice.AfterReturning(result, invocation.Method, invocation.Arguments, invocation.Target);
            return result;
        }
    }

    /// <summary>Turns an advice or advisor object of the configuration into an advisor.</summary>
    internal static class Advisors
    {
        public static IAdvisor From(object item)
        {
            switch (item)
            {
                case IAdvisor advisor: return advisor;
                case IAdvice advice: return new DefaultPointcutAdvisor(advice);
                default: throw new ArgumentException("Object of type " + item?.GetType() + " is neither an advice nor an advisor.");
            }
        }
    }

    /// <summary>
    /// Configuration's way to make a proxy: the product is the Target (or the object named
    /// TargetName) advised by the objects named in InterceptorNames.
    /// </summary>
    public partial class ProxyFactoryObject : IFactoryObject, IObjectFactoryAware
    {
        private object _proxy;

        public object Target { get; set; }
        public string TargetName { get; set; }
        public string[] InterceptorNames { get; set; } = new string[0];
        public string[] ProxyInterfaces { get; set; }
        public bool ProxyTargetType { get; set; }
        public bool IsSingleton { get; set; } = true;
        public IObjectFactory ObjectFactory { private get; set; }

        public object GetObject()
        {
            if (IsSingleton && _proxy != null) return _proxy;
            object target = Target ?? ObjectFactory.GetObject(TargetName);
            var factory = new ProxyFactory(target) { ProxyTargetType = ProxyTargetType };
            if (ProxyInterfaces != null)
            {
                foreach (string name in ProxyInterfaces) factory.AddInterface(TypeResolutionUtils.ResolveType(name));
            }
            foreach (string name in InterceptorNames) factory.AddAdvisor(Advisors.From(ObjectFactory.GetObject(name)));
            object proxy = factory.GetProxy();
            if (IsSingleton) _proxy = proxy;
            return proxy;
        }

        public Type ObjectType
        {
            get
            {
                if (ProxyInterfaces != null && ProxyInterfaces.Length > 0) return TypeResolutionUtils.ResolveType(ProxyInterfaces[0]);
                return Target?.GetType() ?? (TargetName != null && ObjectFactory != null ? ObjectFactory.GetType(TargetName) : typeof(object));
            }
        }
    }
}

namespace Spring.Aop.Framework.AutoProxy
{
    using Spring.Aop.Support;

    /// <summary>Proxies objects as the factory makes them, with the advice the subclass picks.</summary>
    public abstract partial class AbstractAutoProxyCreator : IObjectPostProcessor, IObjectFactoryAware
    {
        public string[] InterceptorNames { get; set; } = new string[0];
        public bool ProxyTargetType { get; set; }
        public IObjectFactory ObjectFactory { protected get; set; }

        public object PostProcessBeforeInitialization(object instance, string name) => instance;

        public object PostProcessAfterInitialization(object instance, string objectName)
        {
            if (instance == null || IsInfrastructure(instance)) return instance;
            List<IAdvisor> advisors = AdvisorsFor(instance, objectName);
            if (advisors == null || advisors.Count == 0) return instance;
            var factory = new ProxyFactory(instance) { ProxyTargetType = ProxyTargetType };
            foreach (string name in InterceptorNames) factory.AddAdvisor(Advisors.From(ObjectFactory.GetObject(name)));
            foreach (IAdvisor advisor in advisors) factory.AddAdvisor(advisor);
            return factory.GetProxy();
        }

        private static bool IsInfrastructure(object instance)
            => instance is IAdvice || instance is IAdvisor || instance is IObjectPostProcessor || instance is IFactoryObject;

        /// <summary>The advisors of the object beside the common interceptors; null or empty means no proxy.</summary>
        protected abstract List<IAdvisor> AdvisorsFor(object instance, string objectName);
    }

    /// <summary>Proxies the objects whose names match ObjectNames ("*" wildcards) with the InterceptorNames advice.</summary>
    public partial class ObjectNameAutoProxyCreator : AbstractAutoProxyCreator
    {
        public IList ObjectNames { get; set; } = new ArrayList();

        protected override List<IAdvisor> AdvisorsFor(object instance, string objectName)
        {
            foreach (string pattern in ObjectNames)
            {
                string regex = "^" + Regex.Escape(pattern.Trim()).Replace("\\*", ".*") + "$";
                if (Regex.IsMatch(objectName, regex)) return new List<IAdvisor> { new DefaultPointcutAdvisor(new PassThrough()) };
            }
            return null;
        }

        private sealed class PassThrough : IMethodInterceptor
        {
            public object Invoke(IMethodInvocation invocation) => invocation.Proceed();
        }
    }

    /// <summary>Proxies every object that some advisor defined in the factory applies to.</summary>
    public partial class DefaultAdvisorAutoProxyCreator : AbstractAutoProxyCreator
    {
        protected override List<IAdvisor> AdvisorsFor(object instance, string objectName)
        {
            var factory = (IListableObjectFactory)ObjectFactory;
            var result = new List<IAdvisor>();
            Type type = instance.GetType();
            MethodInfo[] methods = type.GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .Concat(type.GetInterfaces().SelectMany(i => i.GetMethods())).ToArray();
            foreach (string name in factory.GetObjectNamesForType(typeof(IAdvisor)))
            {
                var advisor = (IAdvisor)factory.GetObject(name);
                if (!(advisor is IPointcutAdvisor pa) || pa.Pointcut == null || methods.Any(m => pa.Pointcut.Matches(m, type)))
                {
                    result.Add(advisor);
                }
            }
            return result;
        }
    }
}
