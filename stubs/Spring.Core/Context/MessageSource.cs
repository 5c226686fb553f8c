// Stand-in for Spring.NET (Spring.Core): Spring.Context message sources: IMessageSource, its error,
// and the message sources the configuration can name (resource sets and static messages).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Resources;
using Spring.Objects.Factory;

namespace Spring.Context
{
    /// <summary>Gives the message text for a message id, formatted with its arguments.</summary>
    public partial interface IMessageSource
    {
        string GetMessage(string name);
        string GetMessage(string name, params object[] arguments);
        string GetMessage(string name, CultureInfo culture);
        string GetMessage(string name, CultureInfo culture, params object[] arguments);
        string GetMessage(string name, string defaultMessage, CultureInfo culture, params object[] arguments);
    }

    /// <summary>Thrown when no message is defined for an id.</summary>
    [Serializable]
    public partial class NoSuchMessageException : ApplicationException
    {
        public NoSuchMessageException(string code) : base("No message found under code '" + code + "'.") { Code = code; }
        public NoSuchMessageException(string code, CultureInfo culture)
            : base("No message found under code '" + code + "' for culture '" + culture + "'.") { Code = code; }
        public string Code { get; }
    }
}

namespace Spring.Context.Support
{
    using Spring.Context;

    /// <summary>
    /// Looks messages up, then formats them with String.Format. Arguments that are themselves
    /// message ids resolvable by the source are not expanded.
    /// </summary>
    public abstract partial class AbstractMessageSource : IMessageSource
    {
        /// <summary>A source asked next when this one has no message for an id.</summary>
        public IMessageSource ParentMessageSource { get; set; }

        /// <summary>The message text for the id and culture, or null when there is none.</summary>
        protected abstract string ResolveMessage(string code, CultureInfo culture);

        public string GetMessage(string name) => GetMessage(name, null, CultureInfo.CurrentUICulture, null);
        public string GetMessage(string name, params object[] arguments) => GetMessage(name, null, CultureInfo.CurrentUICulture, arguments);
        public string GetMessage(string name, CultureInfo culture) => GetMessage(name, null, culture, null);
        public string GetMessage(string name, CultureInfo culture, params object[] arguments) => GetMessage(name, null, culture, arguments);

        public string GetMessage(string name, string defaultMessage, CultureInfo culture, params object[] arguments)
        {
            string message = name == null ? null : ResolveMessage(name, culture ?? CultureInfo.CurrentUICulture);
            if (message == null)
            {
                if (ParentMessageSource != null && name != null)
                {
                    try
                    {
                        return ParentMessageSource.GetMessage(name, culture ?? CultureInfo.CurrentUICulture, arguments);
                    }
                    catch (NoSuchMessageException) when (defaultMessage != null)
                    {
                    }
                }
                if (defaultMessage == null) throw new NoSuchMessageException(name, culture ?? CultureInfo.CurrentUICulture);
                message = defaultMessage;
            }
            return arguments == null || arguments.Length == 0 ? message : string.Format(culture ?? CultureInfo.CurrentUICulture, message, arguments);
        }
    }

    /// <summary>Messages held in memory, added in code or configuration.</summary>
    public partial class StaticMessageSource : AbstractMessageSource
    {
        private readonly Dictionary<string, string> _messages = new Dictionary<string, string>();

        public void AddMessage(string code, CultureInfo culture, string message)
        {
            _messages[Key(code, culture)] = message;
        }

        private static string Key(string code, CultureInfo culture) => code + "|" + (culture ?? CultureInfo.InvariantCulture).Name;

        protected override string ResolveMessage(string code, CultureInfo culture)
        {
            for (CultureInfo c = culture; c != null; c = c.Equals(CultureInfo.InvariantCulture) ? null : c.Parent)
            {
                if (_messages.TryGetValue(Key(code, c), out string message)) return message;
            }
            return null;
        }
    }

    /// <summary>
    /// Messages read from .NET resources: each entry of ResourceManagers is a ResourceManager, or
    /// the name "Namespace.Resources, Assembly" of one.
    /// </summary>
    public partial class ResourceSetMessageSource : AbstractMessageSource
    {
        private readonly List<ResourceManager> _managers = new List<ResourceManager>();
        private IList _resourceManagers = new ArrayList();

        public IList ResourceManagers
        {
            get => _resourceManagers;
            set
            {
                _resourceManagers = value ?? new ArrayList();
                _managers.Clear();
                foreach (object item in _resourceManagers)
                {
                    if (item is ResourceManager manager)
                    {
                        _managers.Add(manager);
                    }
                    else if (item is string name)
                    {
                        int comma = name.IndexOf(',');
                        string baseName = comma > 0 ? name.Substring(0, comma).Trim() : name;
                        System.Reflection.Assembly assembly = comma > 0
                            ? Spring.Core.TypeResolution.TypeResolutionUtils.LoadAssembly(name.Substring(comma + 1).Trim())
                            : System.Reflection.Assembly.GetCallingAssembly();
                        _managers.Add(new ResourceManager(baseName, assembly));
                    }
                }
            }
        }

        protected override string ResolveMessage(string code, CultureInfo culture)
        {
            foreach (ResourceManager manager in _managers)
            {
                string message;
                try
                {
                    message = manager.GetString(code, culture);
                }
                catch (MissingManifestResourceException)
                {
                    continue;
                }
                if (message != null) return message;
            }
            return null;
        }
    }
}
