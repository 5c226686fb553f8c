// Stand-in for Autofac.Events (not served): publishes an event to the IHandleEvent<T>
// components of one lifetime scope.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace Autofac.Events
{
    public partial class EventPublisher : IEventPublisher
    {
        private readonly ILifetimeScope _scope;

        public EventPublisher(ILifetimeScope scope)
        {
            _scope = scope ?? throw new ArgumentNullException(nameof(scope));
        }

        public void Publish(object @event)
        {
            if (@event == null) throw new ArgumentNullException(nameof(@event));

            foreach (var eventType in EventTypes(@event.GetType()))
            {
                var handlerType = typeof(IHandleEvent<>).MakeGenericType(eventType);
                var handlers = (IEnumerable)_scope.Resolve(typeof(IEnumerable<>).MakeGenericType(handlerType));
                var handle = handlerType.GetMethod("Handle");
                foreach (var handler in handlers)
                {
                    try
                    {
                        handle.Invoke(handler, new[] { @event });
                    }
                    catch (TargetInvocationException ex) when (ex.InnerException != null)
                    {
                        System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
                    }
                }
            }
        }

        /// <summary>The event's own type, its base classes, then the interfaces it implements.</summary>
        private static IEnumerable<Type> EventTypes(Type type)
        {
            for (var t = type; t != null; t = t.BaseType)
            {
                yield return t;
            }
            foreach (var i in type.GetInterfaces())
            {
                yield return i;
            }
        }
    }
}
