// Stand-in for Spring.NET (Spring.Core): Spring.Context and Spring.Context.Support, the application
// context read from XML configuration (object factory, message source and event registry in one).
using System;
using System.Collections;
using System.Globalization;
using Spring.Objects.Events;
using Spring.Objects.Factory;
using Spring.Objects.Factory.Config;
using Spring.Objects.Factory.Support;
using Spring.Objects.Factory.Xml;

namespace Spring.Context
{
    public partial interface IApplicationContext : IListableObjectFactory, IMessageSource, IEventRegistry
    {
        string Name { get; }
        IApplicationContext ParentContext { get; }
        DateTime StartupDate { get; }
    }

    /// <summary>Objects that are handed the context that made them.</summary>
    public partial interface IApplicationContextAware
    {
        IApplicationContext ApplicationContext { set; }
    }

    public partial interface IMessageSourceAware
    {
        IMessageSource MessageSource { set; }
    }
}

namespace Spring.Context.Support
{
    /// <summary>
    /// A context over a DefaultListableObjectFactory. Messages come from the object named
    /// "messageSource" when there is one; events go through the context's event registry.
    /// Objects that are post-processors are made first and applied to all others; singletons
    /// that are not lazy are made when the context starts.
    /// </summary>
    public partial class GenericApplicationContext : IApplicationContext
    {
        public const string MessageSourceObjectName = "messageSource";

        private readonly ContextObjectFactory _factory;
        private readonly EventRegistry _events = new EventRegistry();

        public GenericApplicationContext() : this(null) { }

        public GenericApplicationContext(IApplicationContext parent)
        {
            ParentContext = parent;
            _factory = new ContextObjectFactory(this);
            StartupDate = DateTime.Now;
            Name = "Spring.Context";
        }

        public DefaultListableObjectFactory ObjectFactory => _factory;
        public string Name { get; set; }
        public IApplicationContext ParentContext { get; }
        public DateTime StartupDate { get; }

        /// <summary>Makes the post-processors, then every singleton that is not lazy.</summary>
        public virtual void Refresh()
        {
            // Only object post-processors are handled here. Spring.NET's Refresh first applies
            // object factory post-processors (IObjectFactoryPostProcessor) to the object
            // definitions, and this stub does not.
            foreach (string name in _factory.GetObjectNamesForType(typeof(IObjectPostProcessor)))
            {
                var processor = (IObjectPostProcessor)_factory.GetObject(name);
                if (!_factory.ObjectPostProcessors.Contains(processor)) _factory.AddObjectPostProcessor(processor);
            }
            _factory.PreInstantiateSingletons();
        }

        private IMessageSource MessageSource
        {
            get
            {
                if (_factory.ContainsObject(MessageSourceObjectName)) return (IMessageSource)_factory.GetObject(MessageSourceObjectName);
                return ParentContext;
            }
        }

        #region IListableObjectFactory

        public object this[string name] => GetObject(name);

        public object GetObject(string name) => GetObject(name, null, null);
        public object GetObject(string name, Type requiredType) => GetObject(name, requiredType, null);
        public object GetObject(string name, object[] arguments) => GetObject(name, null, arguments);

        public object GetObject(string name, Type requiredType, object[] arguments)
        {
            if (ParentContext != null && !_factory.ContainsObject(name)) return ParentContext.GetObject(name, requiredType, arguments);
            return _factory.GetObject(name, requiredType, arguments);
        }

        public bool ContainsObject(string name) => _factory.ContainsObject(name) || (ParentContext?.ContainsObject(name) ?? false);
        /// <summary>
        /// A name that this factory does not define, in a context with no parent, gives a
        /// NullReferenceException in this stub. Spring.NET throws NoSuchObjectDefinitionException.
        /// </summary>
        public bool IsSingleton(string name) => _factory.ContainsObject(name) ? _factory.IsSingleton(name) : ParentContext.IsSingleton(name);
        /// <summary>
        /// A name defined neither here nor in a parent gives null in this stub. Spring.NET throws
        /// NoSuchObjectDefinitionException for an undefined name.
        /// </summary>
        public Type GetType(string name) => _factory.ContainsObject(name) ? _factory.GetType(name) : ParentContext?.GetType(name);
        public string[] GetAliases(string name) => _factory.GetAliases(name);
        public int ObjectDefinitionCount => _factory.ObjectDefinitionCount;
        public string[] GetObjectDefinitionNames() => _factory.GetObjectDefinitionNames();
        public bool ContainsObjectDefinition(string name) => _factory.ContainsObjectDefinition(name);
        public string[] GetObjectNamesForType(Type type) => _factory.GetObjectNamesForType(type);
        public IDictionary GetObjectsOfType(Type type) => _factory.GetObjectsOfType(type);

        #endregion

        #region IMessageSource

        /// <summary>
        /// With no messageSource object and no parent context, this stub throws
        /// InvalidOperationException. Spring.NET then uses an empty source that delegates to the
        /// parent, so a missing message gives NoSuchMessageException instead.
        /// </summary>
        private IMessageSource RequiredMessageSource
            => MessageSource ?? throw new InvalidOperationException("The context has no object named '" + MessageSourceObjectName + "'.");

        public string GetMessage(string name) => RequiredMessageSource.GetMessage(name);
        public string GetMessage(string name, params object[] arguments) => RequiredMessageSource.GetMessage(name, arguments);
        public string GetMessage(string name, CultureInfo culture) => RequiredMessageSource.GetMessage(name, culture);
        public string GetMessage(string name, CultureInfo culture, params object[] arguments) => RequiredMessageSource.GetMessage(name, culture, arguments);
        public string GetMessage(string name, string defaultMessage, CultureInfo culture, params object[] arguments)
            => RequiredMessageSource.GetMessage(name, defaultMessage, culture, arguments);

        #endregion

        #region IEventRegistry

        public void PublishEvents(object sourceObject) => _events.PublishEvents(sourceObject);
        public void Subscribe(object subscriber) => _events.Subscribe(subscriber);
        public void Subscribe(object subscriber, Type targetSourceType) => _events.Subscribe(subscriber, targetSourceType);
        public void Unsubscribe(object subscriber) => _events.Unsubscribe(subscriber);
        public void Unsubscribe(object subscriber, Type targetSourceType) => _events.Unsubscribe(subscriber, targetSourceType);

        #endregion

        public void Dispose() => _factory.Dispose();

        /// <summary>The context's factory: it hands the context to objects that are context aware.</summary>
        private sealed class ContextObjectFactory : DefaultListableObjectFactory
        {
            private readonly GenericApplicationContext _context;

            public ContextObjectFactory(GenericApplicationContext context) { _context = context; }

            protected override void AwareCallbacks(object instance)
            {
                if (instance is IApplicationContextAware contextAware) contextAware.ApplicationContext = _context;
                if (instance is IMessageSourceAware messageSourceAware && _context.MessageSource != null) messageSourceAware.MessageSource = _context;
            }
        }
    }

    /// <summary>A context whose objects are defined in XML files or embedded XML resources.</summary>
    public partial class XmlApplicationContext : GenericApplicationContext
    {
        public XmlApplicationContext(params string[] configurationLocations) : this(true, null, configurationLocations) { }

        public XmlApplicationContext(IApplicationContext parentContext, params string[] configurationLocations)
            : this(true, parentContext, configurationLocations) { }

        public XmlApplicationContext(bool refresh, IApplicationContext parentContext, params string[] configurationLocations)
            : base(parentContext)
        {
            ConfigurationLocations = configurationLocations;
            var reader = new XmlObjectDefinitionReader(ObjectFactory);
            foreach (string location in configurationLocations) reader.LoadObjectDefinitions(location);
            if (refresh) Refresh();
        }

        public string[] ConfigurationLocations { get; }
    }
}
