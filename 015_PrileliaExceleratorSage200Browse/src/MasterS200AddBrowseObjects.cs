using System;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// Base of a master data module's browse attachment (stock items) for its record type.
    /// </summary>
    public abstract class MasterS200AddBrowseObjects<T> : S200AddBrowseObjectsBase where T : MasterDTO
    {
        protected MasterS200AddBrowseObjects(IMasterAddBrowseObjectsParams<T> objectsParams) : base(objectsParams)
        {
        }
    }
}
