// Stand-in for the Sage 200 SDK (not the real SDK): members of Sage.ObjectStore that the server
// frameworks (070, 058) call and the rest of the stand-in lacks.
using System;

namespace Sage.ObjectStore.Builder
{
    public partial class PersistentObjectAttribute
    {
        public PersistentObjectAttribute(string name, string tableName) : this(name) { TableName = tableName; }
    }
}

namespace Sage.ObjectStore
{
    public partial class PersistentObjectCollection
    {
        public int IndexOf(object item) => item is PersistentObject persistentObject ? IndexOf(persistentObject) : -1;
    }
}
