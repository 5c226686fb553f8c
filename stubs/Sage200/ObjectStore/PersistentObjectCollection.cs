// Stand-in for the Sage 200 SDK (not the real SDK): Sage.ObjectStore collections - the objects of
// one table that pass the collection's query, read from the stand-in's store on first use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace Sage.ObjectStore
{
    public partial interface IMetaDataObjectCollection : IEnumerable
    {
    }

    internal static class EnumeratorExtensions
    {
        public static IEnumerable<object> AsEnumerable(this IEnumerator e)
        {
            while (e.MoveNext()) yield return e.Current;
        }
    }

    public partial class MetaDataObjectCollection : Component, IMetaDataObjectCollection
    {
        public virtual IEnumerator GetEnumerator() => Enumerable.Empty<object>().GetEnumerator();
        public virtual int Count => 0;
        public virtual MetaDataObject First => this[0];
        public virtual MetaDataObject this[int index] => GetEnumerator().AsEnumerable().OfType<MetaDataObject>().ElementAtOrDefault(index);
    }

    public partial class PersistentObjectCollection : MetaDataObjectCollection
    {
        private Query _query;
        private List<PersistentObject> _items;
        private readonly List<PersistentObject> _removed = new List<PersistentObject>();
        internal PersistentObject Parent;
        internal string ParentColumn;
        internal string KindColumn;
        internal object Kind;

        public PersistentObjectCollection() { }
        public PersistentObjectCollection(IContainer container) { }

        public Query Query => _query ?? (_query = new Query(this));

        /// <summary>A prototype of the objects the collection holds.</summary>
        public virtual PersistentObject Owner
        {
            get => Query.Owner;
            set => Query.Owner = value;
        }

        internal List<PersistentObject> Items
        {
            get
            {
                if (_items == null) Load();
                return _items;
            }
        }

        internal void Reset()
        {
            if (_items != null && _items.Any(i => !i.IsStored)) return;
            _items = null;
        }

        internal void Load()
        {
            if (_items != null) return;
            var owner = Owner;
            if (owner == null) throw new InvalidOperationException(GetType().Name + " has no Owner to say what it holds");
            if (Parent != null && !Parent.IsStored) { _items = new List<PersistentObject>(); return; }
            Filters parent = null;
            if (Parent != null)
            {
                parent = new Filters { new Filter(ParentColumn, Parent.PrimaryKey.GetDbKey()) };
                if (KindColumn != null) parent.Add(new Filter(KindColumn, Kind));
            }
            // Filtering, joining and sorting all run in memory over the rows of DataStore.Active
            // through ObjectStoreEngine.Query, whereas the Sage 200 SDK reads a collection's
            // objects by querying its SQL Server database.
            _items = ObjectStoreEngine.Query(owner.GetType(), Query, parent);
            foreach (var i in _items) OnLoaded(i);
        }

        /// <summary>Runs for each object read into the collection.</summary>
        internal virtual void OnLoaded(PersistentObject item)
        {
        }

        public new virtual PersistentObject this[int index]
        {
            get => Items[index];
            set => Items[index] = value;
        }

        public new virtual PersistentObject First => Items.Count > 0 ? Items[0] : null;
        public override int Count => Items.Count;
        public bool IsEmpty => Items.Count == 0;

        /// <summary>Reads the objects that pass the query.</summary>
        public virtual void Find()
        {
            Query.Find();
        }

        /// <summary>Reads the objects that pass the given query.</summary>
        public virtual PersistentObjectCollection Find(Query query)
        {
            if (query != null && !ReferenceEquals(query, _query))
            {
                foreach (var f in query.Filters) if (f is Filter fi) Query.Filters.Add(fi); else Query.Filters.Add((Filters)f);
                Query.Sorts.AddRange(query.Sorts);
                Query.Joins.AddRange(query.Joins);
            }
            Find();
            return this;
        }

        public virtual void Add(PersistentObject item)
        {
            if (!Items.Contains(item)) Items.Add(item);
            if (Parent != null)
            {
                Parent.Track(this);
                item.OnAddedToParent(Parent);
            }
        }

        public virtual void Add(object item) => Add((PersistentObject)item);

        /// <summary>Whether any object of the collection is new or changed.</summary>
        public virtual bool IsDirty
        {
            get => _dirty || (_items != null && _items.Any(i => i.IsNew || i.IsDirty));
            set => _dirty = value;
        }

        private bool _dirty;

        public virtual void Remove(PersistentObject item)
        {
            if (Items.Remove(item) && item.IsStored) _removed.Add(item);
            Parent?.Track(this);
        }

        public virtual void Clear()
        {
            foreach (var i in Items.ToList()) Remove(i);
        }

        public bool Contains(PersistentObject item) => Items.Contains(item);

        public Joins Joins => Query.Joins;
        public Filters DefaultFilters { get; } = new Filters();
        public System.Data.IsolationLevel IsolationLevel { get; set; }

        /// <summary>Reads the objects again.</summary>
        public virtual void Refresh()
        {
            _items = null;
            Load();
        }

        /// <summary>The objects read, as a list.</summary>
        public virtual System.Collections.IList GetList() => Items.ToList();

        /// <summary>Moves an object to another place in the collection.</summary>
        public virtual void Move(int from, int to)
        {
            var o = Items[from];
            Items.RemoveAt(from);
            Items.Insert(to, o);
        }

        /// <summary>Adds a new object of the collection's class.</summary>
        public virtual PersistentObject AddNew()
        {
            var o = (PersistentObject)Activator.CreateInstance(Owner.GetType());
            Add(o);
            return o;
        }
        public int IndexOf(PersistentObject item) => Items.IndexOf(item);

        public override IEnumerator GetEnumerator() => Items.ToList().GetEnumerator();

        /// <summary>Stores the collection's objects and removes those taken out of it.</summary>
        public virtual void Update() => SaveChildren();

        /// <summary>Writes the collection's objects under its parent.</summary>
        internal void SaveChildren()
        {
            foreach (var r in _removed) if (r.IsStored) r.Delete();
            _removed.Clear();
            if (_items == null) return;
            foreach (var i in _items)
            {
                if (ParentColumn != null) i.Fields[ParentColumn]?.Let(f => f.Value = Parent.PrimaryKey.GetDbKey());
                if (KindColumn != null) i.Fields[KindColumn]?.Let(f => f.Value = Kind);
                i.Update();
            }
        }
    }

    /// <summary>The stand-in's typed base for the SDK's collections.</summary>
    public partial class PersistentObjectCollection<T> : Sage.Common.DataAccess.ViewCollection, IEnumerable<T> where T : PersistentObject, new()
    {
        public PersistentObjectCollection() { }

        public override PersistentObject Owner
        {
            get => Query.Owner ?? (Query.Owner = new T());
            set => Query.Owner = value;
        }

        public new virtual T this[int index]
        {
            get => (T)Items[index];
            set => Items[index] = value;
        }

        public new virtual T First => (T)base.First;

        public new PersistentObjectCollection<T> Find(Query query)
        {
            base.Find(query);
            return this;
        }

        public new void Find() => base.Find();

        public new virtual T AddNew() => (T)base.AddNew();

        public new IEnumerator<T> GetEnumerator() => Items.Cast<T>().ToList().GetEnumerator();
        IEnumerator<T> IEnumerable<T>.GetEnumerator() => GetEnumerator();
    }

    internal static class LetExtension
    {
        public static void Let<T>(this T value, Action<T> action) => action(value);
    }
}
