// Stand-in for Spring.NET (Spring.Core): the object factory's interfaces and attributes
// (Spring.Objects.Factory, .Config, .Attributes) that the program and its configuration use.
using System;
using System.Collections;

namespace Spring.Objects.Factory
{
    /// <summary>Gives objects by name from their definitions.</summary>
    public partial interface IObjectFactory : IDisposable
    {
        object this[string name] { get; }
        object GetObject(string name);
        object GetObject(string name, Type requiredType);
        object GetObject(string name, object[] arguments);
        object GetObject(string name, Type requiredType, object[] arguments);
        bool ContainsObject(string name);
        bool IsSingleton(string name);
        Type GetType(string name);
        string[] GetAliases(string name);
    }

    /// <summary>A factory that can also list its objects.</summary>
    public partial interface IListableObjectFactory : IObjectFactory
    {
        int ObjectDefinitionCount { get; }
        string[] GetObjectDefinitionNames();
        bool ContainsObjectDefinition(string name);
        string[] GetObjectNamesForType(Type type);
        IDictionary GetObjectsOfType(Type type);
    }

    /// <summary>An object that makes the object stored under its name.</summary>
    public partial interface IFactoryObject
    {
        object GetObject();
        Type ObjectType { get; }
        bool IsSingleton { get; }
    }

    /// <summary>Called once all properties of the object are set.</summary>
    public partial interface IInitializingObject
    {
        void AfterPropertiesSet();
    }

    public partial interface IObjectFactoryAware
    {
        IObjectFactory ObjectFactory { set; }
    }

    public partial interface IObjectNameAware
    {
        string ObjectName { set; }
    }
}

namespace Spring.Objects.Factory.Config
{
    /// <summary>Sees every object the factory makes, before and after its initialisation.</summary>
    public partial interface IObjectPostProcessor
    {
        object PostProcessBeforeInitialization(object instance, string name);
        object PostProcessAfterInitialization(object instance, string objectName);
    }

    /// <summary>A reference to another object by name, resolved when the object is made.</summary>
    public partial class RuntimeObjectReference
    {
        public RuntimeObjectReference(string objectName) { ObjectName = objectName; }
        public string ObjectName { get; }
        public override string ToString() => "<" + ObjectName + ">";
    }

    /// <summary>A string converted to the target type when it is used.</summary>
    public partial class TypedStringValue
    {
        public TypedStringValue(string value) { Value = value; }
        public TypedStringValue(string value, string targetTypeName) { Value = value; TargetTypeName = targetTypeName; }
        public string Value { get; }
        public string TargetTypeName { get; }
    }

    /// <summary>An expression evaluated, with the object factory's objects as variables, when used.</summary>
    public partial class ExpressionHolder
    {
        public ExpressionHolder(string expression) { Expression = expression; }
        public string Expression { get; }
    }

    public partial class ManagedList : ArrayList
    {
        public string ElementTypeName { get; set; }
    }

    public partial class ManagedSet : ArrayList
    {
        public string ElementTypeName { get; set; }
    }

    public partial class ManagedDictionary : Hashtable
    {
        public string KeyTypeName { get; set; }
        public string ValueTypeName { get; set; }
    }

    public partial class ManagedNameValueCollection : System.Collections.Specialized.NameValueCollection
    {
    }

    /// <summary>An object definition together with the name it is registered under.</summary>
    public partial class ObjectDefinitionHolder
    {
        public ObjectDefinitionHolder(IObjectDefinition definition, string name, string[] aliases = null)
        {
            ObjectDefinition = definition;
            ObjectName = name;
            Aliases = aliases ?? new string[0];
        }

        public IObjectDefinition ObjectDefinition { get; }
        public string ObjectName { get; }
        public string[] Aliases { get; }
    }

    /// <summary>How one object is made: its type, constructor arguments, properties and scope.</summary>
    public partial interface IObjectDefinition
    {
        Type ObjectType { get; set; }
        string ObjectTypeName { get; set; }
        bool IsSingleton { get; set; }
        bool IsAbstract { get; set; }
        bool IsLazyInit { get; set; }
        string ParentName { get; set; }
        string InitMethodName { get; set; }
        string FactoryMethodName { get; set; }
        string FactoryObjectName { get; set; }
        string AutowireMode { get; set; }
        Spring.Objects.Factory.Support.ConstructorArgumentValues ConstructorArgumentValues { get; }
        Spring.Objects.Factory.Support.MutablePropertyValues PropertyValues { get; }
    }
}

namespace Spring.Objects.Factory.Attributes
{
    /// <summary>Marks a property that the factory fills with the one object of its type.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Method | AttributeTargets.Constructor, AllowMultiple = false)]
    public partial class AutowiredAttribute : Attribute
    {
        public AutowiredAttribute() { Required = true; }
        public AutowiredAttribute(bool required) { Required = required; }
        public bool Required { get; set; }
    }

    /// <summary>Names the object to inject into an Autowired member.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Parameter, AllowMultiple = false)]
    public partial class QualifierAttribute : Attribute
    {
        public QualifierAttribute(string value) { Value = value; }
        public string Value { get; }
    }
}
