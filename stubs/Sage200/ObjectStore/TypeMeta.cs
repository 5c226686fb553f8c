// Stand-in for the Sage 200 SDK (not the real SDK): how the stand-in's object store reads a
// persistent class - its table, its key and its columns - from the class itself.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Sage.Common.Data;
using Sage.ObjectStore.Builder;

namespace Sage.ObjectStore
{
    /// <summary>
    /// Reflection over a persistent class builds its table name, key and stored fields once per
    /// type and caches them. The table comes from PersistentObjectAttribute, else from the class
    /// just above the store's base classes. The key column is the first primary-key field, else the
    /// table name plus ID. Properties are walked from the class through its bases, so a derived
    /// property hides a base one of the same name. Find matches a field by property name, column or
    /// alias, and Property matches any public property or alias, both ignoring case and square
    /// brackets.
    /// </summary>
    internal sealed class FieldMeta
    {
        public string Name;            // property name
        public string Column;          // column the value is stored under
        public PropertyInfo Property;
        public FieldInfo Backing;      // a protected Field member the class reads, if it has one
        public bool IsKey;
        public bool IsTransient;
        public Type ValueType;
    }

    /// <summary>Other names (columns, properties) a filter may use for a field.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    internal sealed class AliasAttribute : Attribute
    {
        public AliasAttribute(params string[] names) { Names = names; }
        public string[] Names { get; }
    }

    internal sealed class TypeMeta
    {
        private static readonly ConcurrentDictionary<Type, TypeMeta> Cache = new ConcurrentDictionary<Type, TypeMeta>();

        public Type Type;
        public string Table;
        public string KeyColumn;
        public FieldMeta Key;
        public readonly List<FieldMeta> Fields = new List<FieldMeta>();
        private readonly Dictionary<string, FieldMeta> _byName = new Dictionary<string, FieldMeta>(StringComparer.OrdinalIgnoreCase);

        public static TypeMeta Of(Type type) => Cache.GetOrAdd(type, t => new TypeMeta(t));

        private readonly Dictionary<string, PropertyInfo> _properties = new Dictionary<string, PropertyInfo>(StringComparer.OrdinalIgnoreCase);

        /// <summary>A property (not a stored field) by its name or one of its aliases.</summary>
        public PropertyInfo Property(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            _properties.TryGetValue(name.Trim('[', ']'), out var p);
            return p;
        }

        public FieldMeta Find(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            _byName.TryGetValue(name.Trim('[', ']'), out var f);
            return f;
        }

        internal static bool IsSimple(Type t)
        {
            t = Nullable.GetUnderlyingType(t) ?? t;
            return t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(decimal) || t == typeof(DateTime) || t == typeof(DbKey) || t == typeof(Guid);
        }

        private TypeMeta(Type type)
        {
            Type = type;
            var attr = type.GetCustomAttributes(typeof(PersistentObjectAttribute), true).Cast<PersistentObjectAttribute>().FirstOrDefault();
            Table = attr?.TableName ?? attr?.Name ?? RootName(type);
            var seen = new HashSet<string>();
            for (var t = type; t != null && t != typeof(MetaDataObject) && t != typeof(PersistentObject); t = t.BaseType)
            {
                foreach (var p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                {
                    if (p.GetIndexParameters().Length > 0 || seen.Contains(p.Name)) continue;
                    var md = (MetaDataFieldAttribute)p.GetCustomAttribute(typeof(MetaDataFieldAttribute), true);
                    FieldInfo backing = null;
                    if (md != null)
                    {
                        var backingName = md.FieldPropertyName ?? "_" + p.Name;
                        for (var b = type; b != null && backing == null; b = b.BaseType)
                            backing = b.GetField(backingName, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly);
                        if (backing != null && !typeof(Field).IsAssignableFrom(backing.FieldType)) backing = null;
                    }
                    var simple = IsSimple(p.PropertyType);
                    if (md == null && !(simple && p.CanRead && p.GetSetMethod() != null)) continue;
                    if (md != null && backing == null && !simple) continue;
                    // A derived property that is no field leaves the field of the base class it hides.
                    seen.Add(p.Name);
                    var f = new FieldMeta
                    {
                        Name = p.Name,
                        Column = md?.ColumnName ?? p.Name,
                        Property = p,
                        Backing = backing,
                        IsKey = md?.IsPrimaryKey == true,
                        IsTransient = md?.IsTransient == true || !simple,
                        ValueType = p.PropertyType,
                    };
                    Fields.Add(f);
                    if (f.IsKey && Key == null) Key = f;
                }
            }
            KeyColumn = Key?.Column ?? Table + "ID";
            foreach (var f in Fields)
            {
                if (!_byName.ContainsKey(f.Name)) _byName[f.Name] = f;
            }
            foreach (var p in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (p.GetIndexParameters().Length > 0) continue;
                if (!_properties.ContainsKey(p.Name)) _properties[p.Name] = p;
                foreach (AliasAttribute a in p.GetCustomAttributes(typeof(AliasAttribute), true))
                    foreach (var n in a.Names) if (!_properties.ContainsKey(n)) _properties[n] = p;
            }
            foreach (var f in Fields)
            {
                if (!_byName.ContainsKey(f.Column)) _byName[f.Column] = f;
                foreach (AliasAttribute a in f.Property.GetCustomAttributes(typeof(AliasAttribute), true))
                    foreach (var n in a.Names) if (!_byName.ContainsKey(n)) _byName[n] = f;
            }
        }

        /// <summary>Without an attribute, a class is kept in the table named after the class
        /// that derives straight from the store's base classes.</summary>
        private static string RootName(Type type)
        {
            var t = type;
            while (t.BaseType != null && t.BaseType != typeof(PersistentObject) && t.BaseType != typeof(MetaDataObject) && t.BaseType != typeof(object))
                t = t.BaseType;
            return t.Name;
        }
    }
}
