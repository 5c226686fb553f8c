// Stand-in for the Sage 200 SDK (not the real SDK): Sage.ObjectStore.MetaDataObject and
// PersistentObject - objects whose columns the stand-in's object store keeps in its tables.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using Sage.Common.Data;

namespace Sage.ObjectStore
{
    public partial interface IMetaDataObject
    {
        FieldCollection Fields { get; }
    }

    public partial interface IPersistentObject : IMetaDataObject
    {
    }

    /// <summary>Marks a collection that can build its own objects.</summary>
    public partial interface ISupportsObjectOverride
    {
    }

    public partial class ValidatedEventArgs : EventArgs
    {
        public bool IsValid { get; set; } = true;
        public bool Cancel { get; set; }
        public bool SuppressException { get; set; }
    }

    public partial class MetaDataObject : IMetaDataObject, IDisposable
    {
        private FieldCollection _fields;
        internal bool Dirty;

        public MetaDataObject()
        {
            InitialiseFields();
        }

        internal TypeMeta Meta => TypeMeta.Of(GetType());

        public FieldCollection Fields => _fields;

        /// <summary>The object's field descriptions.</summary>
        public MetaData MetaData => _metaData ?? (_metaData = new MetaData());
        private MetaData _metaData;

        public virtual bool IsDirty
        {
            get => Dirty || Fields.Any(f => f.Meta != null && !f.Meta.IsKey && !f.Meta.IsTransient && Values.Compare(Values.Store(f.Value), f.OriginalValue) != 0);
            set => Dirty = value;
        }

        private void InitialiseFields()
        {
            _fields = new FieldCollection();
            foreach (var fm in Meta.Fields)
            {
                var f = new Field { Name = fm.Name, Owner = this, Meta = fm };
                fm.Backing?.SetValue(this, f);
                _fields.Add(f);
            }
        }

        internal void MarkDirty() => Dirty = true;

        /// <summary>The value of a column or a "[A].[B]" path through linked objects.</summary>
        internal object GetPathValue(string path)
        {
            if (string.IsNullOrEmpty(path)) return null;
            var parts = path.Split(new[] { "].[", "." }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.Trim('[', ']')).ToArray();
            object current = this;
            for (var i = 0; i < parts.Length; i++)
            {
                if (current == null) return null;
                if (current is MetaDataObject mdo)
                {
                    var f = mdo.Fields[parts[i]];
                    if (f != null && (f.Meta == null || !f.Meta.IsTransient || f.Meta.Backing == null || i == parts.Length - 1))
                    {
                        current = f.Meta?.IsKey == true ? (object)((PersistentObject)mdo).PrimaryKey.GetDbKey() : f.Value;
                        continue;
                    }
                    var p = current.GetType().GetProperty(parts[i]);
                    if (p == null || p.GetIndexParameters().Length > 0) return Missing(current, parts[i]);
                    current = p.GetValue(current);
                }
                else
                {
                    var p = current.GetType().GetProperty(parts[i]);
                    if (p == null) return null;
                    current = p.GetValue(current);
                }
            }
            return current;
        }

        private static object Missing(object o, string name) =>
            throw new ArgumentException("The field " + name + " does not exist on " + o.GetType().Name);

        public virtual void Dispose()
        {
        }
    }

    public partial class PersistentObject : MetaDataObject, IPersistentObject
    {
        private readonly Field _key;

        public PersistentObject()
        {
            _key = Fields.FirstOrDefault(f => f.Meta?.IsKey == true) ?? new Field { Name = Meta.KeyColumn, Owner = this };
        }

        public PersistentObject(ConnectionData connectionData, Type metaDataType) : this()
        {
        }

        /// <summary>The record's key; null until the object is first saved.</summary>
        public virtual Field PrimaryKey => _key;

        internal bool IsStored => !_key.IsNull;

        public virtual bool IsNew => !IsStored;

        /// <summary>Whether the object stands for no record.</summary>
        public virtual bool IsNull => !IsStored;

        private ObjectStatusFlags? _status;

        /// <summary>The object's state; a value set stands until it is set again.</summary>
        public virtual ObjectStatusFlags Status
        {
            get => _status ?? (IsStored ? ObjectStatusFlags.Db : ObjectStatusFlags.New);
            set => _status = value;
        }

        /// <summary>Saves the object; the flags change nothing in the stand-in.</summary>
        public virtual void Update(UpdateFlags flags) => Update();

        /// <summary>Drops unsaved changes: the object is read again from its table.</summary>
        public virtual void Discard()
        {
            if (IsStored) Read(PrimaryKey.GetDbKey());
            Dirty = false;
        }

        public virtual void Discard(bool discardChildren) => Discard();
        public virtual void DiscardChanges() => Discard();

        public virtual void UnlockChildren()
        {
        }

        /// <summary>The objects of this object's class that pass the query.</summary>
        public virtual PersistentObjectCollection Find(Query query)
        {
            var c = new PersistentObjectCollection { Owner = this };
            return c.Find(query);
        }

        private readonly List<PersistentObjectCollection> _children = new List<PersistentObjectCollection>();
        internal IEnumerable<PersistentObjectCollection> Children => _children;
        internal void Track(PersistentObjectCollection c) { if (!_children.Contains(c)) _children.Add(c); }

        /// <summary>The collection of this object's child rows (those whose parentColumn holds
        /// this object's key); saved with this object.</summary>
        protected internal TC ChildList<TC>(ref TC cache, string parentColumn, string kindColumn = null, object kind = null) where TC : PersistentObjectCollection, new()
        {
            if (cache == null)
            {
                cache = new TC { Parent = this, ParentColumn = parentColumn, KindColumn = kindColumn, Kind = kind };
                Track(cache);
            }
            return cache;
        }

        /// <summary>Saves the object (a new one gets the next key).</summary>
        public virtual void Update()
        {
            ObjectStoreEngine.Save(this);
        }

        /// <summary>Removes the object from its table.</summary>
        public virtual void Delete()
        {
            ObjectStoreEngine.Delete(this);
        }

        /// <summary>Loads the record of the object's primary key.</summary>
        public virtual bool Read() => Read(PrimaryKey.GetDbKey());

        /// <summary>Loads the record with this key into the object.</summary>
        public virtual bool Read(DbKey key)
        {
            return ObjectStoreEngine.Read(this, key);
        }

        /// <summary>Runs after the object was loaded from its table.</summary>
        protected internal virtual void AfterRead(bool success)
        {
        }

        /// <summary>Runs before the store writes the object: the place where a class raises the
        /// exceptions and warnings its callers expect.</summary>
        protected internal virtual void OnSaving()
        {
        }

        /// <summary>The class a row of this object's table is read as; a class that shares its
        /// table with others (orders and returns, line types) answers from the row.</summary>
        protected internal virtual Type ConcreteType(IDictionary<string, object> row) => GetType();

        /// <summary>Runs when the object is added to a child collection of a parent object.</summary>
        protected internal virtual void OnAddedToParent(PersistentObject parent)
        {
        }

        /// <summary>Saves the object as a new record.</summary>
        public virtual void AddNew() => Update();

        /// <summary>Runs after the store has written the object.</summary>
        protected internal virtual void OnSaved()
        {
        }

        protected internal virtual void OnDeleting()
        {
        }

        protected PersistentObject GetForeignObject(PersistentObject prototype, DbKey key)
        {
            if (key == null || key.IsNull) return null;
            return ObjectStoreEngine.Read(prototype, key) ? prototype : null;
        }

        /// <summary>The child rows whose field (or the key field that an object field links to)
        /// holds this object's parentField.</summary>
        protected PersistentObjectCollection GetForeignObjects(PersistentObjectCollection collection, string parentField, string childField)
        {
            var parentValue = Fields[parentField]?.Meta?.IsKey == true || parentField == _key.Name ? (object)PrimaryKey.GetDbKey() : GetPathValue(parentField);
            var child = collection.Owner.Fields[childField]?.Meta;
            var linked = child?.IsTransient == true ? child.Property.GetCustomAttribute<Builder.MetaDataFieldAttribute>(true)?.LinkedFieldName : null;
            collection.Query.Filters.Add(new Filter(linked ?? childField, parentValue));
            return collection;
        }

        /// <summary>The single child row of type T (created when there is none yet), saved
        /// with this object.</summary>
        protected internal T OneChild<T>(ref PersistentObjectCollection<T> cache, string parentColumn, string kindColumn = null, object kind = null) where T : PersistentObject, new()
        {
            var list = ChildList(ref cache, parentColumn, kindColumn, kind);
            if (list.Count == 0) list.Add(new T());
            return list[0];
        }

        /// <summary>The key of an object, or the null key.</summary>
        protected internal static DbKey Key(PersistentObject o) => o?.PrimaryKey.GetDbKey() ?? DbKey.Null;

        private Dictionary<string, PersistentObject> _links;
        private Dictionary<PersistentObject, Dictionary<string, object>> _linkRows;

        /// <summary>The linked objects read through this object, each with its columns as last
        /// read or saved; one changed through this object is saved with it.</summary>
        internal IEnumerable<KeyValuePair<PersistentObject, Dictionary<string, object>>> Links =>
            _linkRows ?? Enumerable.Empty<KeyValuePair<PersistentObject, Dictionary<string, object>>>();

        internal void Relinked(PersistentObject o) => _linkRows[o] = ObjectStoreEngine.ToRow(o);

        /// <summary>The object of type T whose key is held in this object's column; the same
        /// instance is answered while the key stays.</summary>
        protected internal T Link<T>(DbKey key) where T : PersistentObject, new()
        {
            if (key == null || key.IsNull) return null;
            var id = typeof(T).FullName + "#" + key.Value;
            if (_links != null && _links.TryGetValue(id, out var known)) return (T)known;
            var o = new T();
            if (!o.Read(key)) return null;
            (_links ?? (_links = new Dictionary<string, PersistentObject>()))[id] = o;
            (_linkRows ?? (_linkRows = new Dictionary<PersistentObject, Dictionary<string, object>>()))[o] = ObjectStoreEngine.ToRow(o);
            return o;
        }

        public override string ToString() => GetType().Name + " " + PrimaryKey.GetDbKey();
    }
}

namespace Sage.ObjectStore
{
    /// <summary>The connection an object is read through; the stand-in has one store.</summary>
    public partial class ConnectionData
    {
    }

    public enum ObjectStatusFlags { New = 1, Db = 2, Deleted = 4 }

    public enum UpdateFlags { None = 0, AllowOverrideProtectedProperty = 1, IgnoreEventRaiser = 2 }

    /// <summary>Describes one field of an object's metadata.</summary>
    public partial class FieldDescriptor : Sage.Common.Collections.NamedObject
    {
        public System.Data.DbType DbType { get; set; }
    }

    public partial class MetaData
    {
        public List<FieldDescriptor> FieldDescriptors { get; } = new List<FieldDescriptor>();
    }
}
