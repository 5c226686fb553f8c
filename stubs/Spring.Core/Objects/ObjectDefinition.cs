// Stand-in for Spring.NET (Spring.Core): Spring.Objects.Factory.Support, the object definitions and
// their constructor arguments and property values.
using System;
using System.Collections.Generic;
using Spring.Core.TypeResolution;
using Spring.Objects.Factory.Config;

namespace Spring.Objects.Factory.Support
{
    public partial class ConstructorArgumentValues
    {
        public IDictionary<int, object> IndexedArgumentValues { get; } = new SortedDictionary<int, object>();
        public IList<object> GenericArgumentValues { get; } = new List<object>();
        public IDictionary<string, object> NamedArgumentValues { get; } = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public int ArgumentCount => IndexedArgumentValues.Count + GenericArgumentValues.Count + NamedArgumentValues.Count;
        public bool Empty => ArgumentCount == 0;

        public void AddIndexedArgumentValue(int index, object value) => IndexedArgumentValues[index] = value;
        public void AddGenericArgumentValue(object value) => GenericArgumentValues.Add(value);
        public void AddNamedArgumentValue(string name, object value) => NamedArgumentValues[name] = value;
    }

    public partial class PropertyValue
    {
        public PropertyValue(string name, object value) { Name = name; Value = value; }
        public string Name { get; }
        public object Value { get; }
    }

    public partial class MutablePropertyValues
    {
        private readonly List<PropertyValue> _values = new List<PropertyValue>();

        public IList<PropertyValue> PropertyValues => _values;

        public void Add(string name, object value)
        {
            _values.RemoveAll(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
            _values.Add(new PropertyValue(name, value));
        }

        public bool Contains(string name) => _values.Exists(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    [Serializable]
    public partial class ObjectDefinition : IObjectDefinition
    {
        private Type _objectType;

        public ObjectDefinition() { }

        public ObjectDefinition(Type objectType) { _objectType = objectType; }

        public Type ObjectType
        {
            get
            {
                if (_objectType == null && !string.IsNullOrEmpty(ObjectTypeName))
                {
                    _objectType = TypeResolutionUtils.ResolveType(ObjectTypeName);
                }
                return _objectType;
            }
            set { _objectType = value; }
        }

        public bool HasObjectType => _objectType != null || !string.IsNullOrEmpty(ObjectTypeName);
        public string ObjectTypeName { get; set; }
        public bool IsSingleton { get; set; } = true;
        public bool IsAbstract { get; set; }
        public bool IsLazyInit { get; set; }
        public string ParentName { get; set; }
        public string InitMethodName { get; set; }
        public string DestroyMethodName { get; set; }
        public string FactoryMethodName { get; set; }
        public string FactoryObjectName { get; set; }
        public string AutowireMode { get; set; }
        public ConstructorArgumentValues ConstructorArgumentValues { get; private set; } = new ConstructorArgumentValues();
        public MutablePropertyValues PropertyValues { get; private set; } = new MutablePropertyValues();

        /// <summary>Copies this (child) definition over its parent's settings.</summary>
        internal ObjectDefinition MergeWith(IObjectDefinition parent)
        {
            // The merged definition gets no DestroyMethodName in this stub. Spring.NET's merge
            // keeps the parent's destroy method when the child names none.
            var merged = new ObjectDefinition
            {
                ObjectTypeName = parent.ObjectTypeName,
                IsSingleton = IsSingleton,
                IsLazyInit = IsLazyInit,
                InitMethodName = InitMethodName ?? parent.InitMethodName,
                FactoryMethodName = FactoryMethodName ?? parent.FactoryMethodName,
                FactoryObjectName = FactoryObjectName ?? parent.FactoryObjectName,
                AutowireMode = AutowireMode ?? parent.AutowireMode,
            };
            if (HasObjectType) merged.ObjectType = ObjectType;
            else if (parent is ObjectDefinition od && od.HasObjectType) merged.ObjectType = parent.ObjectType;
            foreach (PropertyValue p in parent.PropertyValues.PropertyValues) merged.PropertyValues.Add(p.Name, p.Value);
            foreach (PropertyValue p in PropertyValues.PropertyValues) merged.PropertyValues.Add(p.Name, p.Value);
            // This stub takes either the child's or the parent's constructor arguments as a whole
            // and shares that same instance with the merged definition. Spring.NET instead adds
            // the child's arguments to a copy of the parent's.
            ConstructorArgumentValues source = ConstructorArgumentValues.Empty ? parent.ConstructorArgumentValues : ConstructorArgumentValues;
            merged.ConstructorArgumentValues = source;
            return merged;
        }
    }

    /// <summary>Where parsers register the definitions they read.</summary>
    public partial interface IObjectDefinitionRegistry
    {
        void RegisterObjectDefinition(string name, IObjectDefinition definition);
        void RegisterAlias(string name, string alias);
        bool ContainsObjectDefinition(string name);
        IObjectDefinition GetObjectDefinition(string name);
    }
}
