/*
 * Adds nothing to SuppliersBrowse except a constructor, which passes the data and metadata
 * delegates straight through.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Sage200.Browses;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Browses
{
    /// <summary>
    /// Supplier browse for choosing the suppliers whose outstanding items are downloaded.
    /// </summary>
    public class PLAllocationDownloadBrowse : SuppliersBrowse
    {
        /// <summary>
        /// Unlike PLAllocationSuppliersBrowse, this passes no after-browse delegate, and the fixed
        /// string it gives the base is different from that browse's.
        /// </summary>
        public PLAllocationDownloadBrowse(Func<Prilelia.DTO.Base.Models.BrowseGetDataArgs, List<object>> getDataFunc, Func<List<Prilelia.DTO.Base.MetaData.BrowseMetadata>> metadataFunc,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, "PLAllocationDownloadBrowse")
        {
        }
    }
}
