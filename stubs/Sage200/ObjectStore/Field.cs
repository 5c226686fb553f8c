// Stand-in for the Sage 200 SDK (not the real SDK): Sage.ObjectStore.Field - one column of an
// object, holding its value either itself or through the object's property.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using Sage.Common.Data;

namespace Sage.ObjectStore
{
    public partial class Field
    {
        private object _value;
        internal MetaDataObject Owner;
        internal FieldMeta Meta;

        public Field() { }

        public string Name { get; set; }
        public string ColumnName => Meta?.Column ?? Name;
        public string ActualColumnName => ColumnName;
        public string FriendlyName => Name;
        public string Category => Meta?.Property?.DeclaringType?.Name;
        public Type Type => Meta?.ValueType ?? Value?.GetType() ?? typeof(object);
        public bool IsDbKey => Type == typeof(DbKey);
        public bool IsExpression => false;
        public bool IsBrowsable => Meta?.Property?.GetCustomAttributes(typeof(BrowsableAttribute), true).Cast<BrowsableAttribute>().All(b => b.Browsable) ?? true;
        private Builder.MetaDataFieldAttribute Attribute => Meta?.Property?.GetCustomAttributes(typeof(Builder.MetaDataFieldAttribute), true).Cast<Builder.MetaDataFieldAttribute>().FirstOrDefault();
        public int Scale => Attribute?.Scale ?? 0;
        public int Precision => Attribute?.Precision ?? 0;
        public System.Data.DbType DbType => Attribute?.DbType ?? System.Data.DbType.Object;
        public bool IsNullable => Attribute?.IsNullable ?? !Type.IsValueType;
        public object DefaultValue => Attribute?.DefaultValue;
        public string Description => Attribute?.Description ?? Name;

        /// <summary>Whether the field was added to the object by a customisation (the stand-in
        /// has the SDK's fields only).</summary>
        public bool IsAddInField => false;
        public string AddInRelationField => null;

        /// <summary>The object the field holds.</summary>
        public object GetObject() => Value;

        /// <summary>This field's value on another object of the same class.</summary>
        public object GetValueFromField(IMetaDataObject item) => ((MetaDataObject)item).Fields[Name]?.Value;

        /// <summary>The value; a field that stands for a plain property reads and writes it.</summary>
        public virtual object Value
        {
            get => ProxiesProperty ? Meta.Property.GetValue(Owner) : _value;
            set
            {
                if (ProxiesProperty)
                {
                    if (Meta.Property.CanWrite) Meta.Property.SetValue(Owner, Values.To(Meta.ValueType, value));
                    return;
                }
                _value = value is PersistentObject po && Meta != null && !Meta.IsTransient ? po.PrimaryKey.GetDbKey() : value;
                Owner?.MarkDirty();
            }
        }

        /// <summary>The value as held, without conversion.</summary>
        public object ValueRaw { get => _value; set => _value = value; }

        public object OriginalValue { get; internal set; }
        public object DbValue => Value ?? DBNull.Value;

        internal bool ProxiesProperty => Meta != null && Meta.Backing == null && Meta.Property != null && !Meta.IsKey;

        public bool IsNull => Value == null || Value is DBNull || (Value is DbKey k && k.IsNull);

        public PropertyDescriptor PropertyDescriptor => Meta?.Property == null ? null
            : TypeDescriptor.GetProperties(Meta.Property.DeclaringType)[Meta.Property.Name];

        public bool IsEnumeration => (Nullable.GetUnderlyingType(Meta?.ValueType ?? typeof(object)) ?? Meta?.ValueType)?.IsEnum == true;

        public DbKey GetDbKey() => Values.To<DbKey>(Value) ?? DbKey.Null;
        public string GetString() => Values.To<string>(Value);
        public short GetInt16() => Values.To<short>(Value);
        public int GetInt32() => Values.To<int>(Value);
        public int GetInt() => Values.To<int>(Value);
        public long GetInt64() => Values.To<long>(Value);
        public decimal GetDecimal() => Values.To<decimal>(Value);
        public double GetDouble() => Values.To<double>(Value);
        public bool GetBoolean() => Values.To<bool>(Value);
        public DateTime GetDateTime() => Values.To<DateTime>(Value);
        public Guid GetGuid() => Values.To<Guid>(Value);

        public override string ToString() => Name;
    }

    /// <summary>The fields of one object, by name or column.</summary>
    public partial class FieldCollection : Sage.Common.Collections.Generic.ArrayHashtable<Field>
    {
        internal void Add(Field f)
        {
            Add(f.Name, f);
            if (f.Meta == null) return;
            AddKey(f.Meta.Column, f);
            foreach (AliasAttribute a in f.Meta.Property.GetCustomAttributes(typeof(AliasAttribute), true))
                foreach (var n in a.Names) AddKey(n, f);
        }

        /// <summary>Adds a field for a description (its value is held by the field).</summary>
        public void Add(FieldDescriptor descriptor) => Add(new Field { Name = descriptor.Name });

        public bool ContainsKey(string name) => Contains(name);

        public Field FindItemByColumnName(string columnName) => this.FirstOrDefault(f => string.Equals(f.ColumnName, columnName, StringComparison.OrdinalIgnoreCase));
    }

    /// <summary>Conversions between stored values and property types.</summary>
    internal static class Values
    {
        public static T To<T>(object v) => (T)To(typeof(T), v);

        public static object To(Type t, object v)
        {
            var under = Nullable.GetUnderlyingType(t);
            if (v == null || v is DBNull)
            {
                if (under != null || !t.IsValueType) return t == typeof(string) ? null : (t == typeof(DbKey) ? DbKey.Null : null);
                return Activator.CreateInstance(t);
            }
            t = under ?? t;
            if (t.IsInstanceOfType(v)) return v;
            if (v is PersistentObject po) v = po.PrimaryKey.GetDbKey();
            if (t == typeof(DbKey)) return new DbKey(DbKey.ToLong(v is DbKey ? v : (v is string s0 && s0.Length == 0 ? null : v)));
            if (v is DbKey k) v = k.Value;
            if (t == typeof(string)) return v is IFormattable fm ? fm.ToString(null, CultureInfo.InvariantCulture) : v.ToString();
            if (t.IsEnum)
            {
                if (v is string es) return long.TryParse(es, out var n) ? Enum.ToObject(t, n) : Enum.Parse(t, es, true);
                return Enum.ToObject(t, Convert.ToInt64(v));
            }
            if (t == typeof(bool))
            {
                if (v is string bs) return bs == "1" || bs.Equals("true", StringComparison.OrdinalIgnoreCase) || bs.Equals("yes", StringComparison.OrdinalIgnoreCase);
                return Convert.ToInt64(v) != 0;
            }
            if (t == typeof(DateTime) && v is string ds) return DateTime.Parse(ds, CultureInfo.InvariantCulture);
            if (t == typeof(Guid)) return v is string gs ? Guid.Parse(gs) : (Guid)v;
            if (v is string ns && ns.Length == 0) return Activator.CreateInstance(t);
            if (v is Enum) v = Convert.ToInt64(v);
            return Convert.ChangeType(v, t, CultureInfo.InvariantCulture);
        }

        /// <summary>A value made comparable: numbers as decimal, keys and enums as numbers,
        /// objects by key, text as text.</summary>
        public static object Comparable(object v)
        {
            switch (v)
            {
                case null: return null;
                case DBNull _: return null;
                case PersistentObject po: return (decimal)po.PrimaryKey.GetDbKey().Value;
                case Field f: return Comparable(f.Value);
                case DbKey k: return (decimal)k.Value;
                case Enum e: return (decimal)Convert.ToInt64(e);
                case bool b: return b ? 1m : 0m;
                case string s: return s;
                case DateTime d: return d;
                case IConvertible c when !(v is char): return Convert.ToDecimal(c, CultureInfo.InvariantCulture);
                default: return v.ToString();
            }
        }

        public static int Compare(object a, object b)
        {
            a = Comparable(a); b = Comparable(b);
            if (a == null || b == null)
            {
                var an = a == null || (a is string sa && sa.Length == 0) || (a is decimal da && da == 0);
                var bn = b == null || (b is string sb && sb.Length == 0) || (b is decimal db && db == 0);
                if (an && bn) return 0;
                return a == null ? -1 : 1;
            }
            if (a is decimal x && b is string ys && decimal.TryParse(ys, NumberStyles.Any, CultureInfo.InvariantCulture, out var y)) return x.CompareTo(y);
            if (b is decimal x2 && a is string ys2 && decimal.TryParse(ys2, NumberStyles.Any, CultureInfo.InvariantCulture, out var y2)) return y2.CompareTo(x2);
            if (a is DateTime ad && b is string bs2 && DateTime.TryParse(bs2, out var bd)) return ad.CompareTo(bd);
            if (a.GetType() == b.GetType() && a is IComparable ca) return ca.CompareTo(b);
            return string.Compare(a.ToString(), b.ToString(), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>A copy of a value fit to keep in a table row.</summary>
        public static object Store(object v)
        {
            switch (v)
            {
                case null: return null;
                case DbKey k: return k.Value;
                case PersistentObject po: return po.PrimaryKey.GetDbKey().Value;
                case Enum e: return Convert.ToInt64(e);
                default: return v;
            }
        }
    }
}
