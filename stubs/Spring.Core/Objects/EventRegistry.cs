// Stand-in for Spring.NET (Spring.Core): Spring.Objects.Events, the registry that wires the events
// of published objects to the handler methods of subscribers.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Spring.Objects.Events
{
    public partial interface IEventRegistry
    {
        /// <summary>Makes the events of the object available to subscribers.</summary>
        void PublishEvents(object sourceObject);
        /// <summary>Wires the subscriber to the events of every published object.</summary>
        void Subscribe(object subscriber);
        /// <summary>Wires the subscriber to the events of published objects of the given type.</summary>
        void Subscribe(object subscriber, Type targetSourceType);
        void Unsubscribe(object subscriber);
        void Unsubscribe(object subscriber, Type targetSourceType);
    }

    /// <summary>
    /// A subscriber's public instance method handles an event when its parameter types are those of
    /// the event's handler delegate. Sources published after a subscription are wired too.
    /// </summary>
    public partial class EventRegistry : IEventRegistry
    {
        private readonly List<object> _sources = new List<object>();
        private readonly List<KeyValuePair<object, Type>> _subscriptions = new List<KeyValuePair<object, Type>>();
        private readonly List<Wiring> _wirings = new List<Wiring>();

        public void PublishEvents(object sourceObject)
        {
            if (sourceObject == null || _sources.Contains(sourceObject)) return;
            _sources.Add(sourceObject);
            foreach (KeyValuePair<object, Type> subscription in _subscriptions.ToArray())
            {
                Wire(subscription.Key, sourceObject, subscription.Value);
            }
        }

        public void Subscribe(object subscriber) => Subscribe(subscriber, null);

        public void Subscribe(object subscriber, Type targetSourceType)
        {
            _subscriptions.Add(new KeyValuePair<object, Type>(subscriber, targetSourceType));
            foreach (object source in _sources.ToArray()) Wire(subscriber, source, targetSourceType);
        }

        public void Unsubscribe(object subscriber) => Unsubscribe(subscriber, null);

        public void Unsubscribe(object subscriber, Type targetSourceType)
        {
            _subscriptions.RemoveAll(s => ReferenceEquals(s.Key, subscriber) && (targetSourceType == null || s.Value == targetSourceType));
            foreach (Wiring wiring in _wirings.Where(w => ReferenceEquals(w.Subscriber, subscriber)
                                                         && (targetSourceType == null || targetSourceType.IsInstanceOfType(w.Source))).ToList())
            {
                wiring.Event.RemoveEventHandler(wiring.Source, wiring.Handler);
                _wirings.Remove(wiring);
            }
        }

        private void Wire(object subscriber, object source, Type targetSourceType)
        {
            if (ReferenceEquals(subscriber, source)) return;
            if (targetSourceType != null && !targetSourceType.IsInstanceOfType(source)) return;
            MethodInfo[] methods = subscriber.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .Where(m => !m.IsSpecialName && m.ReturnType == typeof(void) && !m.IsGenericMethodDefinition).ToArray();
            foreach (EventInfo eventInfo in source.GetType().GetEvents(BindingFlags.Public | BindingFlags.Instance))
            {
                Type handlerType = eventInfo.EventHandlerType;
                Type[] signature = handlerType.GetMethod("Invoke").GetParameters().Select(p => p.ParameterType).ToArray();
                foreach (MethodInfo method in methods)
                {
                    if (!method.GetParameters().Select(p => p.ParameterType).SequenceEqual(signature)) continue;
                    if (_wirings.Any(w => ReferenceEquals(w.Source, source) && ReferenceEquals(w.Subscriber, subscriber) && w.Event.Name == eventInfo.Name && w.Method == method)) continue;
                    Delegate handler = Delegate.CreateDelegate(handlerType, subscriber, method);
                    eventInfo.AddEventHandler(source, handler);
                    _wirings.Add(new Wiring { Source = source, Subscriber = subscriber, Event = eventInfo, Method = method, Handler = handler });
                }
            }
        }

        private sealed class Wiring
        {
            public object Source;
            public object Subscriber;
            public EventInfo Event;
            public MethodInfo Method;
            public Delegate Handler;
        }
    }
}
