// Stand-in for Spring.NET (Spring.Core): Spring.Objects.Factory.Support.DefaultListableObjectFactory,
// which makes objects from their definitions: constructor or factory-method creation, property
// injection with type conversion, references, inner objects, collections, Autowired members,
// aware interfaces, initialisation callbacks, post-processors and factory objects.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Spring.Core.TypeResolution;
using Spring.Expressions;
using Spring.Objects.Factory.Attributes;
using Spring.Objects.Factory.Config;

namespace Spring.Objects.Factory.Support
{
    public partial class DefaultListableObjectFactory : IListableObjectFactory, IObjectDefinitionRegistry
    {
        /// <summary>Prefix of a name that asks for a factory object itself rather than its product.</summary>
        public const string FactoryObjectPrefix = "&";

        private readonly Dictionary<string, IObjectDefinition> _definitions = new Dictionary<string, IObjectDefinition>();
        private readonly List<string> _definitionNames = new List<string>();
        private readonly Dictionary<string, string> _aliases = new Dictionary<string, string>();
        private readonly Dictionary<string, object> _singletons = new Dictionary<string, object>();
        private readonly Dictionary<string, object> _earlySingletons = new Dictionary<string, object>();
        private readonly Dictionary<string, object> _factoryProducts = new Dictionary<string, object>();
        private readonly HashSet<string> _inCreation = new HashSet<string>();
        private readonly List<IObjectPostProcessor> _postProcessors = new List<IObjectPostProcessor>();
        private readonly object _lock = new object();
        private int _innerCounter;

        public IList<IObjectPostProcessor> ObjectPostProcessors => _postProcessors;

        public void AddObjectPostProcessor(IObjectPostProcessor postProcessor) => _postProcessors.Add(postProcessor);

        #region Registry

        public void RegisterObjectDefinition(string name, IObjectDefinition definition)
        {
            if (string.IsNullOrEmpty(name)) throw new ObjectDefinitionStoreException("An object definition needs a name.");
            lock (_lock)
            {
                if (!_definitions.ContainsKey(name)) _definitionNames.Add(name);
                _definitions[name] = definition;
                _singletons.Remove(name);
                _factoryProducts.Remove(name);
            }
        }

        public void RegisterAlias(string name, string alias)
        {
            if (!string.Equals(name, alias, StringComparison.Ordinal)) _aliases[alias] = name;
        }

        public void RegisterSingleton(string name, object instance)
        {
            lock (_lock)
            {
                // The stub overwrites an existing singleton of the same name without complaint.
                // Spring.NET refuses to register a second singleton under a name that is already
                // bound, and throws.
                _singletons[name] = instance;
                if (!_definitions.ContainsKey(name))
                {
                    // The stub builds an object definition for a registered singleton, so that
                    // singleton shows up in ContainsObjectDefinition, GetObjectDefinitionNames and
                    // ObjectDefinitionCount. In Spring.NET, a singleton registered this way has no
                    // definition.
                    _definitions[name] = new ObjectDefinition(instance.GetType());
                    _definitionNames.Add(name);
                }
            }
        }

        public bool ContainsObjectDefinition(string name) => _definitions.ContainsKey(TransformedName(name));

        public IObjectDefinition GetObjectDefinition(string name)
        {
            if (!_definitions.TryGetValue(TransformedName(name), out IObjectDefinition definition))
            {
                throw new NoSuchObjectDefinitionException(name);
            }
            return definition;
        }

        public int ObjectDefinitionCount => _definitionNames.Count;

        public string[] GetObjectDefinitionNames() => _definitionNames.ToArray();

        public string[] GetAliases(string name)
        {
            string canonical = TransformedName(name);
            return _aliases.Where(a => a.Value == canonical).Select(a => a.Key).ToArray();
        }

        private string TransformedName(string name)
        {
            if (name.StartsWith(FactoryObjectPrefix, StringComparison.Ordinal)) name = name.Substring(1);
            int guard = 0;
            while (_aliases.TryGetValue(name, out string target) && guard++ < 32) name = target;
            return name;
        }

        #endregion

        #region IObjectFactory

        public object this[string name] => GetObject(name);

        public object GetObject(string name) => GetObject(name, null, null);

        public object GetObject(string name, Type requiredType) => GetObject(name, requiredType, null);

        public object GetObject(string name, object[] arguments) => GetObject(name, null, arguments);

        public object GetObject(string name, Type requiredType, object[] arguments)
        {
            AssertName(name);
            bool wantFactory = name.StartsWith(FactoryObjectPrefix, StringComparison.Ordinal);
            string canonical = TransformedName(name);
            object instance;
            lock (_lock)
            {
                IObjectDefinition definition = MergedDefinition(canonical);
                if (definition.IsAbstract) throw new ObjectCreationException("Object '" + canonical + "' is abstract and can't be made.");
                if (definition.IsSingleton && (arguments == null || arguments.Length == 0))
                {
                    if (!_singletons.TryGetValue(canonical, out instance) && !_earlySingletons.TryGetValue(canonical, out instance))
                    {
                        instance = CreateObject(canonical, definition, null);
                        _singletons[canonical] = instance;
                    }
                }
                else
                {
                    instance = CreateObject(canonical, definition, arguments);
                }
                if (!wantFactory && instance is IFactoryObject factory)
                {
                    instance = ProductOf(canonical, factory);
                }
            }
            if (requiredType != null && instance != null && !requiredType.IsInstanceOfType(instance))
            {
                // The stub signals a wrong type with ObjectCreationException. Spring.NET throws
                // ObjectNotOfRequiredTypeException when the object is not of the required type.
                throw new ObjectCreationException("Object named '" + name + "' is a " + instance.GetType() + ", not the required " + requiredType + ".");
            }
            return instance;
        }

        private object ProductOf(string name, IFactoryObject factory)
        {
            if (factory.IsSingleton)
            {
                if (!_factoryProducts.TryGetValue(name, out object product))
                {
                    product = ApplyPostProcessorsAfterInitialization(factory.GetObject(), name);
                    _factoryProducts[name] = product;
                }
                return product;
            }
            return ApplyPostProcessorsAfterInitialization(factory.GetObject(), name);
        }

        private static void AssertName(string name)
        {
            if (string.IsNullOrEmpty(name)) throw new ArgumentException("An object name is required.", nameof(name));
        }

        public bool ContainsObject(string name) => _singletons.ContainsKey(TransformedName(name)) || ContainsObjectDefinition(name);

        public bool IsSingleton(string name) => MergedDefinition(TransformedName(name)).IsSingleton;

        public Type GetType(string name)
        {
            string canonical = TransformedName(name);
            if (_singletons.TryGetValue(canonical, out object instance))
            {
                return instance is IFactoryObject f && !name.StartsWith(FactoryObjectPrefix, StringComparison.Ordinal) ? f.ObjectType : instance.GetType();
            }
            IObjectDefinition definition = MergedDefinition(canonical);
            Type type = DeclaredType(definition);
            if (type != null && typeof(IFactoryObject).IsAssignableFrom(type) && !name.StartsWith(FactoryObjectPrefix, StringComparison.Ordinal))
            {
                if (definition.IsAbstract) return null;
                return ((IFactoryObject)GetObject(FactoryObjectPrefix + canonical)).ObjectType;
            }
            return type;
        }

        private Type DeclaredType(IObjectDefinition definition)
        {
            if (definition is ObjectDefinition od && !od.HasObjectType) return null;
            if (definition.FactoryMethodName != null)
            {
                Type owner = definition.FactoryObjectName != null ? GetType(definition.FactoryObjectName) : definition.ObjectType;
                MethodInfo method = owner?.GetMethods().FirstOrDefault(m => m.Name == definition.FactoryMethodName);
                return method?.ReturnType;
            }
            return definition.ObjectType;
        }

        public string[] GetObjectNamesForType(Type type)
        {
            var names = new List<string>();
            foreach (string name in _definitionNames.ToArray())
            {
                IObjectDefinition definition = MergedDefinition(name);
                if (definition.IsAbstract) continue;
                Type objectType = GetType(name);
                if (objectType != null && (type == null || type.IsAssignableFrom(objectType))) names.Add(name);
            }
            return names.ToArray();
        }

        public IDictionary GetObjectsOfType(Type type)
        {
            var result = new Hashtable();
            foreach (string name in GetObjectNamesForType(type)) result[name] = GetObject(name);
            return result;
        }

        /// <summary>Makes every singleton that is not lazy, as the context does when it starts.</summary>
        public void PreInstantiateSingletons()
        {
            foreach (string name in _definitionNames.ToArray())
            {
                IObjectDefinition definition = MergedDefinition(name);
                if (!definition.IsAbstract && definition.IsSingleton && !definition.IsLazyInit)
                {
                    GetObject(FactoryObjectPrefix + name);
                }
            }
        }

        public void Dispose()
        {
            lock (_lock)
            {
                // The stub only calls IDisposable.Dispose on the cached singletons and ignores any
                // destroy method named in a definition. Spring.NET also invokes a configured
                // destroy method when it destroys singletons.
                foreach (object singleton in _singletons.Values.Distinct())
                {
                    if (singleton is IDisposable disposable && !ReferenceEquals(disposable, this)) disposable.Dispose();
                }
                _singletons.Clear();
                _factoryProducts.Clear();
            }
        }

        #endregion

        #region Creation

        protected IObjectDefinition MergedDefinition(string name)
        {
            IObjectDefinition definition = GetObjectDefinition(name);
            if (definition.ParentName != null && definition is ObjectDefinition child)
            {
                return child.MergeWith(MergedDefinition(TransformedName(definition.ParentName)));
            }
            return definition;
        }

        /// <summary>Makes an object from a definition that is not registered under a name.</summary>
        public object CreateInnerObject(IObjectDefinition definition, string name = null)
        {
            if (definition.ParentName != null && definition is ObjectDefinition child)
            {
                definition = child.MergeWith(MergedDefinition(TransformedName(definition.ParentName)));
            }
            object instance = CreateObject(name ?? ("(inner object)#" + (++_innerCounter)), definition, null);
            return instance is IFactoryObject factory ? factory.GetObject() : instance;
        }

        protected virtual object CreateObject(string name, IObjectDefinition definition, object[] arguments)
        {
            if (!_inCreation.Add(name)) throw new ObjectCreationException("Object '" + name + "' is being made and refers to itself through its constructor.");
            try
            {
                object instance = Instantiate(name, definition, arguments);
                if (definition.IsSingleton) _earlySingletons[name] = instance;
                try
                {
                    PopulateObject(name, definition, instance);
                    return InitializeObject(name, definition, instance);
                }
                finally
                {
                    _earlySingletons.Remove(name);
                }
            }
            catch (ObjectsException)
            {
                throw;
            }
            catch (Exception e)
            {
                Exception cause = e is TargetInvocationException tie && tie.InnerException != null ? tie.InnerException : e;
                throw new ObjectCreationException("Error making object '" + name + "': " + cause.Message, cause);
            }
            finally
            {
                _inCreation.Remove(name);
            }
        }

        private object Instantiate(string name, IObjectDefinition definition, object[] arguments)
        {
            if (definition.FactoryMethodName != null)
            {
                object owner = null;
                Type ownerType;
                if (definition.FactoryObjectName != null)
                {
                    owner = GetObject(definition.FactoryObjectName);
                    ownerType = owner.GetType();
                }
                else
                {
                    ownerType = definition.ObjectType;
                }
                var flags = BindingFlags.Public | (owner == null ? BindingFlags.Static : BindingFlags.Instance | BindingFlags.Static);
                MethodBase[] candidates = ownerType.GetMethods(flags).Where(m => m.Name == definition.FactoryMethodName).Cast<MethodBase>().ToArray();
                return Invoke(name, candidates, definition, arguments, owner);
            }
            Type type = definition.ObjectType ?? throw new ObjectCreationException("Object '" + name + "' has no type.");
            if (arguments == null && definition.ConstructorArgumentValues.Empty)
            {
                ConstructorInfo defaultConstructor = type.GetConstructor(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null, Type.EmptyTypes, null);
                if (defaultConstructor != null) return defaultConstructor.Invoke(null);
                if (definition.AutowireMode == "constructor" || type.GetConstructors().Length == 1)
                {
                    return AutowireConstructor(name, type);
                }
            }
            ConstructorInfo[] constructors = type.GetConstructors(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);
            return Invoke(name, constructors, definition, arguments, null);
        }

        private object AutowireConstructor(string name, Type type)
        {
            foreach (ConstructorInfo constructor in type.GetConstructors().OrderByDescending(c => c.GetParameters().Length))
            {
                ParameterInfo[] parameters = constructor.GetParameters();
                var values = new object[parameters.Length];
                bool ok = true;
                for (int i = 0; i < parameters.Length && ok; i++)
                {
                    ok = TryFindUnique(parameters[i].ParameterType, parameters[i].Name, out values[i]);
                }
                if (ok) return constructor.Invoke(values);
            }
            throw new ObjectCreationException("No constructor of " + type + " can be filled for object '" + name + "'.");
        }

        private object Invoke(string name, MethodBase[] candidates, IObjectDefinition definition, object[] arguments, object target)
        {
            ConstructorArgumentValues args = definition.ConstructorArgumentValues;
            int count = arguments?.Length ?? args.ArgumentCount;
            foreach (MethodBase candidate in candidates.OrderByDescending(c => c.IsPublic))
            {
                ParameterInfo[] parameters = candidate.GetParameters();
                if (parameters.Length != count) continue;
                var values = new object[parameters.Length];
                bool ok = true;
                int generic = 0;
                for (int i = 0; i < parameters.Length && ok; i++)
                {
                    object raw;
                    if (arguments != null) raw = arguments[i];
                    else if (args.IndexedArgumentValues.TryGetValue(i, out object indexed)) raw = indexed;
                    else if (args.NamedArgumentValues.TryGetValue(parameters[i].Name, out object named)) raw = named;
                    else if (generic < args.GenericArgumentValues.Count) raw = args.GenericArgumentValues[generic++];
                    else { ok = false; break; }
                    try
                    {
                        values[i] = arguments != null ? raw : ResolveValue(name, parameters[i].Name, raw, parameters[i].ParameterType);
                    }
                    catch (InvalidCastException)
                    {
                        ok = false;
                        break;
                    }
                    ok = TypeConversion.TryConvert(values[i], parameters[i].ParameterType, out values[i]);
                }
                if (!ok) continue;
                return candidate is ConstructorInfo constructor ? constructor.Invoke(values) : candidate.Invoke(target, values);
            }
            throw new ObjectCreationException("No constructor or factory method with " + count + " matching argument(s) for object '" + name + "'.");
        }

        private void PopulateObject(string name, IObjectDefinition definition, object instance)
        {
            Type type = instance.GetType();
            foreach (PropertyValue property in definition.PropertyValues.PropertyValues)
            {
                SetProperty(name, instance, type, property.Name, property.Value);
            }
            if (definition.AutowireMode == "byType" || definition.AutowireMode == "byName")
            {
                foreach (PropertyInfo property in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
                {
                    if (!property.CanWrite || property.GetIndexParameters().Length > 0 || definition.PropertyValues.Contains(property.Name)) continue;
                    if (property.PropertyType.IsValueType || property.PropertyType == typeof(string)) continue;
                    object value;
                    if (definition.AutowireMode == "byName")
                    {
                        if (!ContainsObject(property.Name)) continue;
                        value = GetObject(property.Name);
                        if (!property.PropertyType.IsInstanceOfType(value)) continue;
                    }
                    else if (!TryFindUnique(property.PropertyType, property.Name, out value))
                    {
                        continue;
                    }
                    property.SetValue(instance, value, null);
                }
            }
            InjectAutowiredMembers(name, definition, instance);
        }

        /// <summary>Fills the members marked with AutowiredAttribute that the definition leaves unset.</summary>
        private void InjectAutowiredMembers(string name, IObjectDefinition definition, object instance)
        {
            for (Type t = instance.GetType(); t != null && t != typeof(object); t = t.BaseType)
            {
                const BindingFlags flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly;
                foreach (PropertyInfo property in t.GetProperties(flags))
                {
                    var autowired = (AutowiredAttribute)Attribute.GetCustomAttribute(property, typeof(AutowiredAttribute));
                    if (autowired == null || definition.PropertyValues.Contains(property.Name) || !property.CanWrite) continue;
                    var qualifier = (QualifierAttribute)Attribute.GetCustomAttribute(property, typeof(QualifierAttribute));
                    if (FindAutowireCandidate(name, property.PropertyType, qualifier?.Value, property.Name, autowired.Required, out object value))
                    {
                        property.SetValue(instance, value, null);
                    }
                }
                foreach (FieldInfo field in t.GetFields(flags))
                {
                    var autowired = (AutowiredAttribute)Attribute.GetCustomAttribute(field, typeof(AutowiredAttribute));
                    if (autowired == null) continue;
                    var qualifier = (QualifierAttribute)Attribute.GetCustomAttribute(field, typeof(QualifierAttribute));
                    if (FindAutowireCandidate(name, field.FieldType, qualifier?.Value, field.Name, autowired.Required, out object value))
                    {
                        field.SetValue(instance, value);
                    }
                }
            }
        }

        private bool FindAutowireCandidate(string objectName, Type type, string qualifier, string memberName, bool required, out object value)
        {
            if (qualifier != null)
            {
                value = GetObject(qualifier, type);
                return true;
            }
            if (TryFindUnique(type, memberName, out value)) return true;
            if (required)
            {
                throw new ObjectCreationException("Object '" + objectName + "' needs exactly one object of type " + type + " for member '" + memberName + "'.");
            }
            return false;
        }

        /// <summary>The one object of the type, or among several the one named like the member.</summary>
        private bool TryFindUnique(Type type, string preferredName, out object value)
        {
            string[] names = GetObjectNamesForType(type);
            if (names.Length == 1)
            {
                value = GetObject(names[0]);
                return true;
            }
            string match = names.FirstOrDefault(n => string.Equals(n, preferredName, StringComparison.OrdinalIgnoreCase));
            value = match != null ? GetObject(match) : null;
            return match != null;
        }

        private void SetProperty(string objectName, object instance, Type type, string propertyPath, object rawValue)
        {
            // "A.B" sets B on the object held by property A.
            int dot = propertyPath.LastIndexOf('.');
            if (dot > 0)
            {
                object owner = Expression.Parse(propertyPath.Substring(0, dot)).GetValue(instance);
                SetProperty(objectName, owner, owner.GetType(), propertyPath.Substring(dot + 1), rawValue);
                return;
            }
            PropertyInfo property = FindProperty(type, propertyPath);
            if (property != null && property.CanWrite)
            {
                object value = ResolveValue(objectName, propertyPath, rawValue, property.PropertyType);
                property.SetValue(instance, TypeConversion.Convert(value, property.PropertyType), null);
                return;
            }
            if (property != null && rawValue is IList && typeof(IList).IsAssignableFrom(property.PropertyType))
            {
                // A read-only list property is filled in place.
                var target = (IList)property.GetValue(instance, null);
                Type elementType = ElementType(property.PropertyType);
                foreach (object item in (IList)ResolveValue(objectName, propertyPath, rawValue, typeof(ArrayList)))
                {
                    target.Add(TypeConversion.Convert(item, elementType));
                }
                return;
            }
            FieldInfo field = type.GetField(propertyPath, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (field != null)
            {
                field.SetValue(instance, TypeConversion.Convert(ResolveValue(objectName, propertyPath, rawValue, field.FieldType), field.FieldType));
                return;
            }
            throw new ObjectCreationException("Object '" + objectName + "' (" + type + ") has no writable property '" + propertyPath + "'.");
        }

        private static PropertyInfo FindProperty(Type type, string name)
        {
            for (Type t = type; t != null; t = t.BaseType)
            {
                foreach (PropertyInfo p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                {
                    if (string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) && p.GetIndexParameters().Length == 0 && (p.CanWrite || t == type))
                    {
                        if (p.CanWrite) return p;
                    }
                }
            }
            return type.GetProperties(BindingFlags.Public | BindingFlags.Instance).FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        private static Type ElementType(Type collectionType)
        {
            if (collectionType.IsArray) return collectionType.GetElementType();
            Type generic = collectionType.IsGenericType ? collectionType : collectionType.GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>));
            if (generic != null && generic.GetGenericArguments().Length == 1) return generic.GetGenericArguments()[0];
            return typeof(object);
        }

        /// <summary>Turns a configured value into the object that is injected.</summary>
        protected virtual object ResolveValue(string objectName, string member, object value, Type targetType)
        {
            switch (value)
            {
                case null:
                    return null;
                case RuntimeObjectReference reference:
                    return GetObject(reference.ObjectName);
                case ObjectDefinitionHolder holder:
                    return CreateInnerObject(holder.ObjectDefinition, holder.ObjectName);
                case IObjectDefinition inner:
                    return CreateInnerObject(inner);
                case TypedStringValue typed:
                    return TypeConversion.Convert(typed.Value, typed.TargetTypeName != null ? TypeResolutionUtils.ResolveType(typed.TargetTypeName) : targetType);
                case ExpressionHolder expression:
                    return Expression.Parse(expression.Expression).GetValue(this, new ObjectsAsVariables(this));
                case ManagedDictionary dictionary:
                    return ResolveDictionary(objectName, member, dictionary, targetType);
                case ManagedSet set:
                    return ResolveList(objectName, member, set, set.ElementTypeName, targetType);
                case ManagedList list:
                    return ResolveList(objectName, member, list, list.ElementTypeName, targetType);
                case ManagedNameValueCollection nameValues:
                    return nameValues;
                case string text:
                    return targetType == typeof(object) || targetType == typeof(string) ? text : TypeConversion.Convert(text, targetType);
                default:
                    return value;
            }
        }

        private object ResolveList(string objectName, string member, IList source, string elementTypeName, Type targetType)
        {
            Type elementType = elementTypeName != null ? TypeResolutionUtils.ResolveType(elementTypeName) : ElementType(targetType);
            var items = new List<object>();
            foreach (object item in source) items.Add(TypeConversion.Convert(ResolveValue(objectName, member, item, elementType), elementType));
            if (targetType.IsArray)
            {
                Array array = Array.CreateInstance(elementType, items.Count);
                for (int i = 0; i < items.Count; i++) array.SetValue(items[i], i);
                return array;
            }
            Type concrete;
            if (targetType.IsGenericType && targetType.IsInterface)
            {
                Type definition = targetType.GetGenericTypeDefinition();
                concrete = definition == typeof(ISet<>) ? typeof(HashSet<>).MakeGenericType(elementType) : typeof(List<>).MakeGenericType(elementType);
            }
            else if (!targetType.IsInterface && !targetType.IsAbstract && typeof(IEnumerable).IsAssignableFrom(targetType) && targetType != typeof(string))
            {
                concrete = targetType;
            }
            else
            {
                concrete = elementTypeName != null ? typeof(List<>).MakeGenericType(elementType) : typeof(ArrayList);
            }
            object collection = Activator.CreateInstance(concrete);
            MethodInfo add = concrete.GetMethod("Add", new[] { elementType }) ?? concrete.GetMethod("Add");
            foreach (object item in items) add.Invoke(collection, new[] { item });
            return collection;
        }

        private object ResolveDictionary(string objectName, string member, ManagedDictionary source, Type targetType)
        {
            Type keyType = source.KeyTypeName != null ? TypeResolutionUtils.ResolveType(source.KeyTypeName) : typeof(object);
            Type valueType = source.ValueTypeName != null ? TypeResolutionUtils.ResolveType(source.ValueTypeName) : typeof(object);
            Type generic = targetType.IsGenericType && targetType.GetGenericArguments().Length == 2 ? targetType : null;
            if (generic != null)
            {
                keyType = generic.GetGenericArguments()[0];
                valueType = generic.GetGenericArguments()[1];
            }
            IDictionary result = generic != null || source.KeyTypeName != null || source.ValueTypeName != null
                ? (IDictionary)Activator.CreateInstance(targetType.IsInterface || generic == null ? typeof(Dictionary<,>).MakeGenericType(keyType, valueType) : targetType)
                : new Hashtable();
            foreach (DictionaryEntry entry in source)
            {
                result[TypeConversion.Convert(ResolveValue(objectName, member, entry.Key, keyType), keyType)] =
                    TypeConversion.Convert(ResolveValue(objectName, member, entry.Value, valueType), valueType);
            }
            return result;
        }

        private object InitializeObject(string name, IObjectDefinition definition, object instance)
        {
            if (instance is IObjectNameAware nameAware) nameAware.ObjectName = name;
            if (instance is IObjectFactoryAware factoryAware) factoryAware.ObjectFactory = this;
            AwareCallbacks(instance);
            foreach (IObjectPostProcessor processor in _postProcessors.ToArray())
            {
                if (!ReferenceEquals(processor, instance)) instance = processor.PostProcessBeforeInitialization(instance, name) ?? instance;
            }
            if (instance is IInitializingObject initializing) initializing.AfterPropertiesSet();
            if (!string.IsNullOrEmpty(definition.InitMethodName))
            {
                MethodInfo init = instance.GetType().GetMethod(definition.InitMethodName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null, Type.EmptyTypes, null)
                    ?? throw new ObjectCreationException("Init method '" + definition.InitMethodName + "' not found on object '" + name + "'.");
                init.Invoke(instance, null);
            }
            if (instance is IFactoryObject) return instance;
            return ApplyPostProcessorsAfterInitialization(instance, name);
        }

        /// <summary>Hook for the context to hand itself to objects that ask for it.</summary>
        protected virtual void AwareCallbacks(object instance) { }

        private object ApplyPostProcessorsAfterInitialization(object instance, string name)
        {
            foreach (IObjectPostProcessor processor in _postProcessors.ToArray())
            {
                if (!ReferenceEquals(processor, instance)) instance = processor.PostProcessAfterInitialization(instance, name) ?? instance;
            }
            return instance;
        }

        #endregion

        /// <summary>Lets expressions in configuration refer to objects by name as variables.</summary>
        private sealed class ObjectsAsVariables : Hashtable
        {
            private readonly DefaultListableObjectFactory _factory;
            public ObjectsAsVariables(DefaultListableObjectFactory factory) { _factory = factory; }
            public override bool Contains(object key) => base.Contains(key) || _factory.ContainsObject((string)key);
            public override object this[object key]
            {
                get => base.Contains(key) ? base[key] : _factory.GetObject((string)key);
                set => base[key] = value;
            }
        }
    }
}
