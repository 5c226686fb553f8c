// Stand-in for the Sage 200 SDK (not the real SDK): the stand-in's base for the SDK's
// "XFactory.Factory" classes, which create objects and fetch them by key.
using Sage.Common.Data;

namespace Sage.ObjectStore
{
    public abstract partial class ObjectFactory<TFactory, T> where TFactory : new() where T : class, new()
    {
        public static TFactory Factory { get; } = new TFactory();

        public virtual T CreateNew() => new T();

        /// <summary>The object with the key, or null when there is none.</summary>
        public virtual T Fetch(DbKey key)
        {
            var o = new T();
            return o is PersistentObject po && po.Read(key) ? o : null;
        }
    }

    public abstract partial class CollectionFactory<TFactory, TCollection> where TFactory : new() where TCollection : new()
    {
        public static TFactory Factory { get; } = new TFactory();

        public virtual TCollection CreateNew() => new TCollection();
    }
}
