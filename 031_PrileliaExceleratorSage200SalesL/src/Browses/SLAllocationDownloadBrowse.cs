/*
 * Customer browse for the allocation download, named "SLAllocationDownloadBrowse".
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Browses
{
    public class SLAllocationDownloadBrowse : CustomersBrowse
    {
        /// <summary>
        /// Uses the base constructor overload that takes no after-browse callback, unlike the
        /// customer allocation browse.
        /// </summary>
        public SLAllocationDownloadBrowse(Func<Prilelia.DTO.Base.Models.BrowseGetDataArgs, List<object>> getDataFunc, Func<List<Prilelia.DTO.Base.MetaData.BrowseMetadata>> metadataFunc,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, "SLAllocationDownloadBrowse")
        {

        }
    }
}
