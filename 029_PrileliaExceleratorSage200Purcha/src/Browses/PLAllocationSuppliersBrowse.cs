using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.UI.ViewModels;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Browses
{
    /// <summary>
    /// Supplier browse of the Account range, which hands each pass to the allocation download
    /// through the after-browse delegate.
    /// </summary>
    public class PLAllocationSuppliersBrowse : SuppliersBrowse
    {
        public PLAllocationSuppliersBrowse(Func<Prilelia.DTO.Base.Models.BrowseGetDataArgs, List<object>> getDataFunc, Func<List<Prilelia.DTO.Base.MetaData.BrowseMetadata>> metadataFunc, Action<BasicBrowseViewModel, int> ifAllMethodToInvoke,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(getDataFunc, metadataFunc, ifAllMethodToInvoke, browseExceleratorBaseParams, "PLAllocationSuppliersBrowse")
        {
        }
    }
}
