// Stand-in for Spring.NET (Spring.Data): the parsers of the database and tx XML namespaces:
//   <db:provider id="DbProvider" provider="SqlServer-2.0" connectionString="..."/>
//   <tx:attribute-driven transaction-manager="TransactionManager"/>
// The latter proxies every object with [Transaction] methods so they run in transactions.
using System.Xml;
using Spring.Aop.Framework.AutoProxy;
using Spring.Aop.Support;
using Spring.Objects.Factory.Config;
using Spring.Objects.Factory.Support;
using Spring.Objects.Factory.Xml;
using Spring.Transaction.Interceptor;

namespace Spring.Data.Config
{
    [NamespaceParser(Namespace = "http://www.springframework.net/database")]
    public partial class DatabaseNamespaceParser : INamespaceParser
    {
        public void Init() { }

        public IObjectDefinition ParseElement(XmlElement element, ParserContext parserContext)
        {
            if (element.LocalName != "provider")
            {
                throw new Spring.Objects.Factory.ObjectDefinitionStoreException("Unknown database element <" + element.Name + ">.");
            }
            var definition = new ObjectDefinition(typeof(Spring.Data.Common.DbProviderFactory)) { FactoryMethodName = "GetDbProvider" };
            definition.ConstructorArgumentValues.AddIndexedArgumentValue(0, element.GetAttribute("provider"));
            if (element.HasAttribute("connectionString"))
            {
                definition.PropertyValues.Add("ConnectionString", element.GetAttribute("connectionString"));
            }
            return definition;
        }
    }
}

namespace Spring.Transaction.Config
{
    [NamespaceParser(Namespace = "http://www.springframework.net/tx")]
    public partial class TxNamespaceParser : INamespaceParser
    {
        private const string AutoProxyCreatorName = "Spring.Transaction.Config.AutoProxyCreator";

        public void Init() { }

        public IObjectDefinition ParseElement(XmlElement element, ParserContext parserContext)
        {
            // Only <tx:attribute-driven> is parsed here, and any other tx element, <tx:advice>
            // among them, throws; Spring.NET's tx namespace parser handles <tx:advice> as well.
            if (element.LocalName != "attribute-driven")
            {
                throw new Spring.Objects.Factory.ObjectDefinitionStoreException("Unknown tx element <" + element.Name + ">.");
            }
            string manager = element.HasAttribute("transaction-manager") ? element.GetAttribute("transaction-manager") : "transactionManager";
            var interceptor = new ObjectDefinition(typeof(TransactionInterceptor));
            interceptor.PropertyValues.Add("TransactionManager", new RuntimeObjectReference(manager));
            var advisor = new ObjectDefinition(typeof(AttributeMatchMethodPointcutAdvisor));
            advisor.PropertyValues.Add("Attribute", typeof(TransactionAttribute));
            advisor.PropertyValues.Add("Advice", new ObjectDefinitionHolder(interceptor, "TransactionInterceptor"));
            parserContext.Registry.RegisterObjectDefinition("Spring.Transaction.Config.TransactionAdvisor#" + manager, advisor);
            if (!parserContext.Registry.ContainsObjectDefinition(AutoProxyCreatorName))
            {
                parserContext.Registry.RegisterObjectDefinition(AutoProxyCreatorName, new ObjectDefinition(typeof(DefaultAdvisorAutoProxyCreator)));
            }
            return null;
        }
    }
}
