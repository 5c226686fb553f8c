// Stand-in for Spring.NET (Spring.Core): Spring.Objects.Factory.Xml, reading object definitions from
// the XML configuration (<objects>, <object>, <constructor-arg>, <property>, <ref>, <value>, <list>,
// <set>, <dictionary>, <name-values>, <null>, <alias>, <import>) and the namespace parsers that
// handle elements of other XML namespaces.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using Spring.Core.TypeResolution;
using Spring.Objects.Factory.Config;
using Spring.Objects.Factory.Support;

namespace Spring.Objects.Factory.Xml
{
    /// <summary>Parses the elements of one XML namespace into object definitions.</summary>
    public partial interface INamespaceParser
    {
        void Init();
        IObjectDefinition ParseElement(XmlElement element, ParserContext parserContext);
    }

    /// <summary>Parses one element into an object definition.</summary>
    public partial interface IObjectDefinitionParser
    {
        IObjectDefinition ParseElement(XmlElement element, ParserContext parserContext);
    }

    /// <summary>Names the XML namespace (and schema) that a namespace parser handles.</summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public partial class NamespaceParserAttribute : Attribute
    {
        public string Namespace { get; set; }
        public string SchemaLocation { get; set; }
        public Type SchemaLocationAssemblyHint { get; set; }
    }

    /// <summary>A namespace parser that hands each element to the parser registered for its name.</summary>
    public abstract partial class NamespaceParserSupport : INamespaceParser
    {
        private readonly Dictionary<string, IObjectDefinitionParser> _parsers = new Dictionary<string, IObjectDefinitionParser>();

        public abstract void Init();

        protected void RegisterObjectDefinitionParser(string elementName, IObjectDefinitionParser parser)
        {
            _parsers[elementName] = parser;
        }

        public virtual IObjectDefinition ParseElement(XmlElement element, ParserContext parserContext)
        {
            if (!_parsers.TryGetValue(element.LocalName, out IObjectDefinitionParser parser))
            {
                throw new ObjectDefinitionStoreException("No parser for element <" + element.Name + "> in namespace " + element.NamespaceURI + ".");
            }
            return parser.ParseElement(element, parserContext);
        }
    }

    /// <summary>
    /// The namespace parsers known to the XML reader. Parsers of Spring's own namespaces are found
    /// by the namespace; others are registered by the program (RegisterParser).
    /// </summary>
    public static partial class NamespaceParserRegistry
    {
        private static readonly Dictionary<string, INamespaceParser> Parsers = new Dictionary<string, INamespaceParser>();

        private static readonly Dictionary<string, string> WellKnown = new Dictionary<string, string>
        {
            { "http://www.springframework.net/validation", "Spring.Validation.Config.ValidationNamespaceParser, Spring.Core" },
            { "http://www.springframework.net/database", "Spring.Data.Config.DatabaseNamespaceParser, Spring.Data" },
            { "http://www.springframework.net/tx", "Spring.Transaction.Config.TxNamespaceParser, Spring.Data" },
        };

        public static void RegisterParser(Type parserType)
        {
            var attribute = (NamespaceParserAttribute)Attribute.GetCustomAttribute(parserType, typeof(NamespaceParserAttribute));
            if (attribute == null || string.IsNullOrEmpty(attribute.Namespace))
            {
                throw new ArgumentException(parserType + " has no NamespaceParser attribute naming its namespace.");
            }
            RegisterParser((INamespaceParser)Activator.CreateInstance(parserType), attribute.Namespace, attribute.SchemaLocation);
        }

        /// <summary>
        /// The schemaLocation argument is ignored in this stub. Spring.NET loads that schema and
        /// uses it when it validates configuration documents.
        /// </summary>
        public static void RegisterParser(INamespaceParser parser, string namespaceUri, string schemaLocation)
        {
            parser.Init();
            lock (Parsers) Parsers[namespaceUri] = parser;
        }

        public static INamespaceParser GetParser(string namespaceUri)
        {
            lock (Parsers)
            {
                if (Parsers.TryGetValue(namespaceUri, out INamespaceParser parser)) return parser;
                if (!WellKnown.TryGetValue(namespaceUri, out string typeName)) return null;
                parser = (INamespaceParser)Activator.CreateInstance(TypeResolutionUtils.ResolveType(typeName));
                parser.Init();
                Parsers[namespaceUri] = parser;
                return parser;
            }
        }
    }

    /// <summary>What a parser needs: the registry to register into and the helper that reads values.</summary>
    public partial class ParserContext
    {
        public ParserContext(ObjectDefinitionParserHelper parserHelper, IObjectDefinitionRegistry registry)
        {
            ParserHelper = parserHelper;
            Registry = registry;
        }

        public ObjectDefinitionParserHelper ParserHelper { get; }
        public IObjectDefinitionRegistry Registry { get; }
    }

    /// <summary>Reads object definitions, values and nested elements of the default namespace.</summary>
    public partial class ObjectDefinitionParserHelper
    {
        public const string ObjectsNamespaceUri = "http://www.springframework.net";

        private readonly IObjectDefinitionRegistry _registry;
        private int _generated;

        public ObjectDefinitionParserHelper(IObjectDefinitionRegistry registry) { _registry = registry; }

        public static bool IsDefaultNamespace(XmlNode node)
            => string.IsNullOrEmpty(node.NamespaceURI) || node.NamespaceURI == ObjectsNamespaceUri;

        private ParserContext Context => new ParserContext(this, _registry);

        public string GenerateName(IObjectDefinition definition)
        {
            string typeName = definition.ObjectTypeName ?? definition.ObjectType?.FullName ?? "object";
            return typeName + "#" + (++_generated);
        }

        /// <summary>Reads an &lt;object&gt; element.</summary>
        public ObjectDefinitionHolder ParseObjectDefinitionElement(XmlElement element)
        {
            string id = Attr(element, "id");
            var aliases = new List<string>();
            string names = Attr(element, "name");
            if (names != null) aliases.AddRange(names.Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries));
            if (id == null && aliases.Count > 0)
            {
                id = aliases[0];
                aliases.RemoveAt(0);
            }
            var definition = new ObjectDefinition
            {
                ObjectTypeName = Attr(element, "type"),
                ParentName = Attr(element, "parent"),
                InitMethodName = Attr(element, "init-method"),
                DestroyMethodName = Attr(element, "destroy-method"),
                FactoryMethodName = Attr(element, "factory-method"),
                FactoryObjectName = Attr(element, "factory-object"),
                AutowireMode = Attr(element, "autowire"),
            };
            string singleton = Attr(element, "singleton") ?? (Attr(element, "scope") is string scope ? (scope == "singleton").ToString() : null);
            if (singleton != null) definition.IsSingleton = bool.Parse(singleton);
            if (Attr(element, "abstract") is string isAbstract) definition.IsAbstract = bool.Parse(isAbstract);
            string lazy = Attr(element, "lazy-init") ?? Attr(element.OwnerDocument.DocumentElement, "default-lazy-init");
            if (lazy != null && lazy != "default") definition.IsLazyInit = bool.Parse(lazy);
            if (definition.AutowireMode == null && Attr(element.OwnerDocument.DocumentElement, "default-autowire") is string autowire)
            {
                definition.AutowireMode = autowire;
            }

            foreach (XmlElement child in element.ChildNodes.OfType<XmlElement>())
            {
                if (!IsDefaultNamespace(child)) continue;
                switch (child.LocalName)
                {
                    case "constructor-arg":
                        object argument = ParseValueHolder(child, "constructor-arg");
                        if (Attr(child, "index") is string index) definition.ConstructorArgumentValues.AddIndexedArgumentValue(int.Parse(index), argument);
                        else if (Attr(child, "name") is string argName) definition.ConstructorArgumentValues.AddNamedArgumentValue(argName, argument);
                        else definition.ConstructorArgumentValues.AddGenericArgumentValue(argument);
                        break;
                    case "property":
                        string propertyName = Attr(child, "name") ?? throw new ObjectDefinitionStoreException("<property> needs a name in object '" + id + "'.");
                        definition.PropertyValues.Add(propertyName, ParseValueHolder(child, propertyName));
                        break;
                    case "description":
                        break;
                    default:
                        // Method-injection children such as <lookup-method> and <replaced-method>
                        // reach this case and throw in this stub. Spring.NET reads them into the
                        // definition.
                        throw new ObjectDefinitionStoreException("Unknown element <" + child.Name + "> in object '" + id + "'.");
                }
            }
            return new ObjectDefinitionHolder(definition, id ?? GenerateName(definition), aliases.ToArray());
        }

        /// <summary>The value of a &lt;property&gt; or &lt;constructor-arg&gt;: an attribute or one child element.</summary>
        private object ParseValueHolder(XmlElement element, string name)
        {
            if (Attr(element, "ref") is string reference) return new RuntimeObjectReference(reference);
            if (Attr(element, "value") is string value) return Attr(element, "type") is string typeName ? (object)new TypedStringValue(value, typeName) : value;
            if (Attr(element, "expression") is string expression) return new ExpressionHolder(expression);
            XmlElement child = element.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.LocalName != "description");
            if (child == null) return element.InnerText.Trim().Length > 0 ? element.InnerText : null;
            return ParsePropertySubElement(child, name);
        }

        /// <summary>A value element: &lt;value&gt;, &lt;ref&gt;, &lt;null&gt;, &lt;list&gt;, &lt;set&gt;, &lt;dictionary&gt;, &lt;name-values&gt;, an inner &lt;object&gt;, or an element of another namespace.</summary>
        public object ParsePropertySubElement(XmlElement element, string name)
        {
            if (!IsDefaultNamespace(element)) return ParseNestedCustomElement(element);
            switch (element.LocalName)
            {
                case "object":
                    return ParseObjectDefinitionElement(element);
                case "ref":
                    // A <ref parent="..."> here becomes an ordinary reference, so it is resolved
                    // in the same factory. Spring.NET resolves it in the parent factory.
                    return new RuntimeObjectReference(Attr(element, "object") ?? Attr(element, "local") ?? Attr(element, "parent")
                        ?? throw new ObjectDefinitionStoreException("<ref> needs an object name."));
                case "idref":
                    return Attr(element, "object") ?? Attr(element, "local");
                case "value":
                    return Attr(element, "type") is string typeName ? (object)new TypedStringValue(element.InnerText, typeName) : element.InnerText;
                case "expression":
                    return new ExpressionHolder(Attr(element, "value") ?? element.InnerText);
                case "null":
                    return null;
                case "list":
                    var list = new ManagedList { ElementTypeName = Attr(element, "element-type") };
                    foreach (XmlElement item in element.ChildNodes.OfType<XmlElement>()) list.Add(ParsePropertySubElement(item, name));
                    return list;
                case "set":
                    var set = new ManagedSet { ElementTypeName = Attr(element, "element-type") };
                    // Duplicate items are kept because ManagedSet in this stub is an ArrayList.
                    // Spring.NET's ManagedSet is a set, so a repeated value is stored only once.
                    foreach (XmlElement item in element.ChildNodes.OfType<XmlElement>()) set.Add(ParsePropertySubElement(item, name));
                    return set;
                case "dictionary":
                    var dictionary = new ManagedDictionary { KeyTypeName = Attr(element, "key-type"), ValueTypeName = Attr(element, "value-type") };
                    foreach (XmlElement entry in element.ChildNodes.OfType<XmlElement>().Where(e => e.LocalName == "entry"))
                    {
                        object key = Attr(entry, "key") ?? (object)(Attr(entry, "key-ref") is string keyRef ? new RuntimeObjectReference(keyRef) : null);
                        if (key == null)
                        {
                            XmlElement keyElement = entry.ChildNodes.OfType<XmlElement>().First(e => e.LocalName == "key");
                            key = ParsePropertySubElement(keyElement.ChildNodes.OfType<XmlElement>().First(), name);
                        }
                        object entryValue;
                        if (Attr(entry, "value") is string v) entryValue = v;
                        else if (Attr(entry, "value-ref") is string vr) entryValue = new RuntimeObjectReference(vr);
                        else entryValue = ParsePropertySubElement(entry.ChildNodes.OfType<XmlElement>().First(e => e.LocalName != "key"), name);
                        dictionary[key] = entryValue;
                    }
                    return dictionary;
                case "name-values":
                    var nameValues = new ManagedNameValueCollection();
                    foreach (XmlElement add in element.ChildNodes.OfType<XmlElement>()) nameValues.Add(Attr(add, "key"), Attr(add, "value"));
                    return nameValues;
                default:
                    throw new ObjectDefinitionStoreException("Unknown value element <" + element.Name + "> for '" + name + "'.");
            }
        }

        /// <summary>An element of another namespace nested as a value: its definition as an inner object.</summary>
        public object ParseNestedCustomElement(XmlElement element)
        {
            INamespaceParser parser = NamespaceParserRegistry.GetParser(element.NamespaceURI)
                ?? throw new ObjectDefinitionStoreException("No parser is registered for namespace " + element.NamespaceURI + ".");
            IObjectDefinition definition = parser.ParseElement(element, Context);
            if (definition == null) return null;
            string id = Attr(element, "id");
            if (id != null)
            {
                if (!_registry.ContainsObjectDefinition(id)) _registry.RegisterObjectDefinition(id, definition);
                return new RuntimeObjectReference(id);
            }
            return new ObjectDefinitionHolder(definition, GenerateName(definition));
        }

        /// <summary>A top-level element of another namespace: the parser registers its definition.</summary>
        public void ParseCustomElement(XmlElement element)
        {
            INamespaceParser parser = NamespaceParserRegistry.GetParser(element.NamespaceURI)
                ?? throw new ObjectDefinitionStoreException("No parser is registered for namespace " + element.NamespaceURI + ".");
            IObjectDefinition definition = parser.ParseElement(element, Context);
            if (definition != null)
            {
                string id = Attr(element, "id") ?? GenerateName(definition);
                if (!_registry.ContainsObjectDefinition(id)) _registry.RegisterObjectDefinition(id, definition);
            }
        }

        public static string Attr(XmlElement element, string name)
        {
            if (element == null || !element.HasAttribute(name)) return null;
            return element.GetAttribute(name);
        }
    }

    /// <summary>Loads the object definitions of XML documents into a registry.</summary>
    public partial class XmlObjectDefinitionReader
    {
        private readonly IObjectDefinitionRegistry _registry;
        private readonly ObjectDefinitionParserHelper _helper;

        public XmlObjectDefinitionReader(IObjectDefinitionRegistry registry)
        {
            _registry = registry;
            _helper = new ObjectDefinitionParserHelper(registry);
        }

        public void LoadObjectDefinitions(string location)
        {
            using (Stream stream = Spring.Core.IO.ConfigurationResource.Open(location))
            {
                var document = new XmlDocument();
                // The document is loaded without schema validation in this stub. Unknown
                // attributes or misplaced elements pass unless the parsing below rejects them.
                // Spring.NET validates configuration documents against its objects schema.
                document.Load(stream);
                LoadObjectDefinitions(document, location);
            }
        }

        public void LoadObjectDefinitions(XmlDocument document, string location)
        {
            XmlElement root = document.DocumentElement;
            if (root == null || root.LocalName != "objects")
            {
                throw new ObjectDefinitionStoreException("The configuration " + location + " has no <objects> root element.");
            }
            foreach (XmlElement element in root.ChildNodes.OfType<XmlElement>())
            {
                if (!ObjectDefinitionParserHelper.IsDefaultNamespace(element))
                {
                    _helper.ParseCustomElement(element);
                    continue;
                }
                switch (element.LocalName)
                {
                    case "object":
                        ObjectDefinitionHolder holder = _helper.ParseObjectDefinitionElement(element);
                        _registry.RegisterObjectDefinition(holder.ObjectName, holder.ObjectDefinition);
                        foreach (string alias in holder.Aliases) _registry.RegisterAlias(holder.ObjectName, alias);
                        break;
                    case "alias":
                        _registry.RegisterAlias(ObjectDefinitionParserHelper.Attr(element, "name"), ObjectDefinitionParserHelper.Attr(element, "alias"));
                        break;
                    case "import":
                        LoadObjectDefinitions(Spring.Core.IO.ConfigurationResource.Relative(location, ObjectDefinitionParserHelper.Attr(element, "resource")));
                        break;
                    case "description":
                        break;
                    default:
                        throw new ObjectDefinitionStoreException("Unknown element <" + element.Name + "> in " + location + ".");
                }
            }
        }
    }
}

namespace Spring.Core.IO
{
    /// <summary>
    /// Opens configuration by location: "assembly://Assembly/Namespace/File.xml" (an embedded
    /// resource), "file://path" or a plain path (relative to the application's folder).
    /// </summary>
    public static partial class ConfigurationResource
    {
        private const string AssemblyScheme = "assembly://";
        private const string FileScheme = "file://";

        public static Stream Open(string location)
        {
            if (location.StartsWith(AssemblyScheme, StringComparison.OrdinalIgnoreCase))
            {
                string[] parts = location.Substring(AssemblyScheme.Length).Split(new[] { '/' }, 3);
                if (parts.Length != 3) throw new ArgumentException("Assembly resource '" + location + "' must be assembly://Assembly/Namespace/File.");
                Assembly assembly = TypeResolutionUtils.LoadAssembly(parts[0])
                    ?? throw new FileNotFoundException("Assembly '" + parts[0] + "' of resource " + location + " not found.");
                string resourceName = parts[1].Replace('/', '.') + "." + parts[2].Replace('/', '.');
                Stream stream = assembly.GetManifestResourceStream(resourceName);
                if (stream == null)
                {
                    string match = assembly.GetManifestResourceNames().FirstOrDefault(n => string.Equals(n, resourceName, StringComparison.OrdinalIgnoreCase));
                    stream = match != null ? assembly.GetManifestResourceStream(match) : null;
                }
                return stream ?? throw new FileNotFoundException("Resource '" + resourceName + "' is not embedded in " + assembly.GetName().Name + ".", location);
            }
            string path = location.StartsWith(FileScheme, StringComparison.OrdinalIgnoreCase) ? location.Substring(FileScheme.Length) : location;
            path = path.Replace('\\', Path.DirectorySeparatorChar);
            if (path.StartsWith("~")) path = path.Substring(1).TrimStart('/', Path.DirectorySeparatorChar);
            if (!Path.IsPathRooted(path)) path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path);
            return File.OpenRead(path);
        }

        /// <summary>A location beside another one, for &lt;import resource="..."/&gt;.</summary>
        public static string Relative(string baseLocation, string resource)
        {
            if (resource.Contains("://") || Path.IsPathRooted(resource)) return resource;
            int slash = baseLocation.LastIndexOf('/');
            if (baseLocation.StartsWith(AssemblyScheme, StringComparison.OrdinalIgnoreCase))
            {
                return baseLocation.Substring(0, slash + 1) + resource;
            }
            string path = baseLocation.StartsWith(FileScheme, StringComparison.OrdinalIgnoreCase) ? baseLocation.Substring(FileScheme.Length) : baseLocation;
            return Path.Combine(Path.GetDirectoryName(path) ?? string.Empty, resource);
        }
    }
}
