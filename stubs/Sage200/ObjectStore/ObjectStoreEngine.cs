// Stand-in for the Sage 200 SDK (not the real SDK): reads, writes and queries objects against the
// stand-in's in-memory tables, and Sage.ObjectStore.PersistentObjectTransaction.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Common.Data;

namespace Sage.ObjectStore
{
    internal static class ObjectStoreEngine
    {
        public static TableData Table(Type type) => DataStore.Active.Table(TypeMeta.Of(type).Table);

        public static void Fill(PersistentObject o, long key, Dictionary<string, object> row)
        {
            var meta = o.Meta;
            o.PrimaryKey.ValueRaw = o.PrimaryKey.OriginalValue = new DbKey(key);
            foreach (var f in o.Fields)
            {
                if (f.Meta == null || f.Meta.IsKey || f.Meta.IsTransient) continue;
                if (!row.TryGetValue(f.Meta.Column, out var v) && !row.TryGetValue(f.Meta.Name, out v)) continue;
                if (f.ProxiesProperty)
                {
                    if (f.Meta.Property.CanWrite) f.Meta.Property.SetValue(o, Values.To(f.Meta.ValueType, v));
                }
                else
                {
                    f.ValueRaw = f.Meta.ValueType == typeof(DbKey) || f.Meta.ValueType.IsEnum ? Values.To(f.Meta.ValueType, v) : v;
                }
                f.OriginalValue = v;
            }
            o.Dirty = false;
            o.AfterRead(true);
        }

        public static Dictionary<string, object> ToRow(PersistentObject o)
        {
            var row = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            foreach (var f in o.Fields)
            {
                if (f.Meta == null || f.Meta.IsKey || f.Meta.IsTransient) continue;
                row[f.Meta.Column] = Values.Store(f.Value);
            }
            return row;
        }

        public static bool Read(PersistentObject o, DbKey key)
        {
            if (key == null || key.IsNull) return false;
            var t = Table(o.GetType());
            if (!t.Rows.TryGetValue(key.Value, out var row)) return false;
            Fill(o, key.Value, row);
            return true;
        }

        public static T Get<T>(DbKey key) where T : PersistentObject, new()
        {
            var o = new T();
            return Read(o, key) ? o : null;
        }

        public static void Save(PersistentObject o)
        {
            o.OnSaving();
            var t = Table(o.GetType());
            long key = o.PrimaryKey.GetDbKey().Value;
            if (key == 0)
            {
                key = t.NextKey++;
                o.PrimaryKey.ValueRaw = new DbKey(key);
            }
            else if (key >= t.NextKey) t.NextKey = key + 1;
            var row = ToRow(o);
            if (t.Rows.TryGetValue(key, out var old))
                foreach (var kv in old) if (!row.ContainsKey(kv.Key)) row[kv.Key] = kv.Value;
            t.Rows[key] = row;
            foreach (var c in o.Children.ToList()) c.SaveChildren();
            o.Dirty = false;
            foreach (var f in o.Fields) f.OriginalValue = Values.Store(f.Value);
            foreach (var l in o.Links.ToList())
            {
                if (!l.Key.IsStored || !Differs(ToRow(l.Key), l.Value)) continue;
                Save(l.Key);
                o.Relinked(l.Key);
            }
            o.OnSaved();
            DataStore.Save();
        }

        /// <summary>Whether a row's columns differ from an earlier copy.</summary>
        private static bool Differs(Dictionary<string, object> row, Dictionary<string, object> before)
        {
            foreach (var kv in row)
            {
                before.TryGetValue(kv.Key, out var v);
                if (Values.Compare(kv.Value, v) != 0) return true;
            }
            return false;
        }

        public static void Delete(PersistentObject o)
        {
            o.OnDeleting();
            Table(o.GetType()).Rows.Remove(o.PrimaryKey.GetDbKey().Value);
            DataStore.Save();
        }

        /// <summary>The objects of a type whose rows pass the query (and the extra filter), in
        /// the query's sort order.</summary>
        public static List<PersistentObject> Query(Type type, Query query, Filters extra)
        {
            var meta = TypeMeta.Of(type);
            var table = DataStore.Active.Table(meta.Table);
            var result = new List<PersistentObject>();
            var proto = (PersistentObject)Activator.CreateInstance(type);
            foreach (var kv in table.Rows)
            {
                var concrete = proto.ConcreteType(kv.Value);
                if (!type.IsAssignableFrom(concrete)) continue;
                var o = (PersistentObject)Activator.CreateInstance(concrete);
                Fill(o, kv.Key, kv.Value);
                var joined = Join(meta, kv.Key, kv.Value, query.Joins);
                if (joined == null) continue;
                Func<string, object> read = name => Read(o, joined, name);
                if (extra != null && !extra.Matches(read)) continue;
                if (!query.Filters.Matches(read)) continue;
                result.Add(o);
            }
            foreach (var s in query.Sorts.AsEnumerable().Reverse())
            {
                var name = s.Name;
                var keyed = result.Select((o, i) => new { o, i, v = Read(o, null, name) }).ToList();
                keyed.Sort((a, b) =>
                {
                    var c = Values.Compare(a.v, b.v);
                    if (!s.Ascending) c = -c;
                    return c != 0 ? c : a.i.CompareTo(b.i);
                });
                result = keyed.Select(x => x.o).ToList();
            }
            return result;
        }

        private static Dictionary<string, Dictionary<string, object>> Join(TypeMeta meta, long key, Dictionary<string, object> row, List<Join> joins)
        {
            var rows = new Dictionary<string, Dictionary<string, object>>(StringComparer.OrdinalIgnoreCase);
            var own = new Dictionary<string, object>(row, StringComparer.OrdinalIgnoreCase) { [meta.KeyColumn] = key };
            rows[meta.Table] = own;
            foreach (var j in joins)
            {
                if (!rows.TryGetValue(j.FromTable, out var from)) from = own;
                from.TryGetValue(j.FromColumn, out var fromValue);
                var to = DataStore.Active.Table(j.ToTable);
                Dictionary<string, object> match = null;
                foreach (var r in to.Rows)
                {
                    var cand = new Dictionary<string, object>(r.Value, StringComparer.OrdinalIgnoreCase) { [j.ToTable + "ID"] = r.Key };
                    cand.TryGetValue(j.ToColumn, out var toValue);
                    if (Values.Compare(fromValue, toValue) != 0) continue;
                    var tableName = j.ToTable;
                    if (!j.Filters.Matches(n => ReadRow(cand, tableName, n))) continue;
                    match = cand;
                    break;
                }
                if (match == null && j.Type == JoinType.Inner) return null;
                rows[j.ToTable] = match ?? new Dictionary<string, object>();
            }
            return rows;
        }

        private static object ReadRow(Dictionary<string, object> row, string table, string name)
        {
            var parts = name.Split(new[] { "].[" }, StringSplitOptions.None);
            var column = parts[parts.Length - 1].Trim('[', ']');
            return row.TryGetValue(column, out var v) ? v : null;
        }

        private static object Read(PersistentObject o, Dictionary<string, Dictionary<string, object>> joined, string name)
        {
            if (joined != null && name.StartsWith("["))
            {
                var parts = name.Split(new[] { "].[" }, StringSplitOptions.None);
                if (parts.Length == 2 && joined.TryGetValue(parts[0].Trim('['), out var r))
                    return r.TryGetValue(parts[1].Trim(']'), out var v) ? v : null;
            }
            var f = o.Fields[name.Trim('[', ']')];
            // An object field is read through its property, which loads the object it links to.
            if (f != null && f.Meta?.IsTransient != true) return f.Meta?.IsKey == true ? o.PrimaryKey.GetDbKey() : f.Value;
            if (string.Equals(name, o.Meta.KeyColumn, StringComparison.OrdinalIgnoreCase) || string.Equals(name, o.PrimaryKey.Name, StringComparison.OrdinalIgnoreCase))
                return o.PrimaryKey.GetDbKey();
            var p = o.Meta.Property(name);
            if (p != null) return p.GetValue(o);
            return o.GetPathValue(name);
        }
    }

    public enum RollbackStorageType { Automatic = 0, Memory = 1, InMemory = 1, Disk = 2 }

    /// <summary>Everything written while the transaction is open is kept only if it commits;
    /// disposing it without Commit puts every table back as it was.</summary>
    public partial class PersistentObjectTransaction : IDisposable
    {
        private bool _open;

        public PersistentObjectTransaction() : this(RollbackStorageType.Automatic) { }

        public PersistentObjectTransaction(RollbackStorageType storage)
        {
            // DataStore.Begin opens a rollback point in the in-memory tables, whereas the Sage 200
            // SDK opens a transaction on its SQL Server database. The storage argument plays no
            // part here.
            DataStore.Begin();
            _open = true;
        }

        public void Commit()
        {
            if (!_open) return;
            _open = false;
            DataStore.End(true);
        }

        public void Rollback()
        {
            if (!_open) return;
            _open = false;
            DataStore.End(false);
        }

        public void Dispose() => Rollback();
    }
}
