// Stand-in for Spring.NET (Spring.Core): Spring.Validation.Config, the parser of the validation XML
// namespace (http://www.springframework.net/validation): <group>, <ref>, <validator> and <message>.
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;
using Spring.Expressions;
using Spring.Objects.Factory.Config;
using Spring.Objects.Factory.Support;
using Spring.Objects.Factory.Xml;
using Spring.Validation.Actions;

namespace Spring.Validation.Config
{
    /// <summary>
    /// &lt;group id fast-validate test when&gt; holds validators (&lt;group&gt;, &lt;ref name&gt;,
    /// &lt;validator type test when&gt;, inner &lt;object&gt;s and elements of other namespaces),
    /// &lt;message id providers when&gt; actions with &lt;param value="expression"/&gt; children,
    /// and &lt;property&gt; settings. Other attributes set the property of the same name
    /// (group-message-id sets GroupMessageId).
    /// </summary>
    [NamespaceParser(Namespace = "http://www.springframework.net/validation")]
    public partial class ValidationNamespaceParser : INamespaceParser
    {
        public const string Namespace = "http://www.springframework.net/validation";

        public void Init() { }

        public IObjectDefinition ParseElement(XmlElement element, ParserContext parserContext)
        {
            switch (element.LocalName)
            {
                case "group": return ParseGroupElement(element, parserContext, typeof(ValidatorGroup));
                case "ref": return ParseReference(element);
                case "validator": return ParseValidator(element, parserContext);
                case "message": return ParseMessage(element).ObjectDefinition;
                // Only group, ref, validator and message are read in this stub; Spring.NET's
                // validation parser also reads elements such as any, exclusive, required,
                // condition and regex, which throw here.
                default: throw new Spring.Objects.Factory.ObjectDefinitionStoreException("Unknown validation element <" + element.Name + ">.");
            }
        }

        /// <summary>Reads a group element into a definition of the given group type.</summary>
        public IObjectDefinition ParseGroupElement(XmlElement element, ParserContext parserContext, Type groupType)
        {
            var definition = new ObjectDefinition(groupType);
            SetCommonProperties(element, definition);
            var validators = new ManagedList();
            var actions = new ManagedList();
            foreach (XmlElement child in element.ChildNodes.OfType<XmlElement>())
            {
                if (child.NamespaceURI == Namespace && child.LocalName == "message")
                {
                    actions.Add(ParseMessage(child));
                }
                else if (child.NamespaceURI == Namespace)
                {
                    validators.Add(new ObjectDefinitionHolder(ParseElement(child, parserContext), parserContext.ParserHelper.GenerateName(definition)));
                }
                else if (ObjectDefinitionParserHelper.IsDefaultNamespace(child) && child.LocalName == "property")
                {
                    definition.PropertyValues.Add(child.GetAttribute("name"), ParseProperty(child, parserContext));
                }
                else
                {
                    validators.Add(parserContext.ParserHelper.ParsePropertySubElement(child, "Validators"));
                }
            }
            if (validators.Count > 0) definition.PropertyValues.Add("Validators", validators);
            if (actions.Count > 0) definition.PropertyValues.Add("Actions", actions);
            return definition;
        }

        private static object ParseProperty(XmlElement property, ParserContext parserContext)
        {
            if (property.HasAttribute("ref")) return new RuntimeObjectReference(property.GetAttribute("ref"));
            if (property.HasAttribute("value")) return property.GetAttribute("value");
            XmlElement child = property.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            return child == null ? property.InnerText : parserContext.ParserHelper.ParsePropertySubElement(child, property.GetAttribute("name"));
        }

        private IObjectDefinition ParseValidator(XmlElement element, ParserContext parserContext)
        {
            var definition = new ObjectDefinition { ObjectTypeName = element.GetAttribute("type") };
            SetCommonProperties(element, definition, "type");
            var actions = new ManagedList();
            foreach (XmlElement child in element.ChildNodes.OfType<XmlElement>())
            {
                if (child.NamespaceURI == Namespace && child.LocalName == "message") actions.Add(ParseMessage(child));
                else if (child.LocalName == "property") definition.PropertyValues.Add(child.GetAttribute("name"), ParseProperty(child, parserContext));
            }
            if (actions.Count > 0) definition.PropertyValues.Add("Actions", actions);
            return definition;
        }

        private static IObjectDefinition ParseReference(XmlElement element)
        {
            var definition = new ObjectDefinition(typeof(ValidatorReference));
            definition.PropertyValues.Add("Name", element.GetAttribute("name"));
            if (element.HasAttribute("context")) definition.PropertyValues.Add("Context", Expression.Parse(element.GetAttribute("context")));
            if (element.HasAttribute("when")) definition.PropertyValues.Add("When", Expression.Parse(element.GetAttribute("when")));
            return definition;
        }

        private static ObjectDefinitionHolder ParseMessage(XmlElement element)
        {
            var definition = new ObjectDefinition(typeof(ErrorMessageAction));
            definition.ConstructorArgumentValues.AddIndexedArgumentValue(0, element.GetAttribute("id"));
            string[] providers = element.GetAttribute("providers").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(p => p.Trim()).ToArray();
            definition.ConstructorArgumentValues.AddIndexedArgumentValue(1, providers);
            IExpression[] parameters = element.ChildNodes.OfType<XmlElement>().Where(e => e.LocalName == "param")
                .Select(e => Expression.Parse(e.GetAttribute("value"))).ToArray();
            if (parameters.Length > 0) definition.PropertyValues.Add("Parameters", parameters);
            if (element.HasAttribute("when")) definition.PropertyValues.Add("When", Expression.Parse(element.GetAttribute("when")));
            return new ObjectDefinitionHolder(definition, "message#" + element.GetAttribute("id"));
        }

        /// <summary>test and when become expressions; every other attribute but id sets a property.</summary>
        private static void SetCommonProperties(XmlElement element, ObjectDefinition definition, params string[] skip)
        {
            foreach (XmlAttribute attribute in element.Attributes)
            {
                if (attribute.Name == "id" || attribute.Name.StartsWith("xmlns", StringComparison.Ordinal) || skip.Contains(attribute.Name)) continue;
                if (attribute.Name == "test" || attribute.Name == "when")
                {
                    definition.PropertyValues.Add(attribute.Name, Expression.Parse(attribute.Value));
                }
                else
                {
                    definition.PropertyValues.Add(PropertyName(attribute.LocalName), attribute.Value);
                }
            }
        }

        /// <summary>"fast-validate" gives "FastValidate".</summary>
        private static string PropertyName(string attributeName)
        {
            var name = new StringBuilder();
            foreach (string part in attributeName.Split('-'))
            {
                if (part.Length > 0) name.Append(char.ToUpper(part[0], CultureInfo.InvariantCulture)).Append(part.Substring(1));
            }
            return name.ToString();
        }
    }
}
