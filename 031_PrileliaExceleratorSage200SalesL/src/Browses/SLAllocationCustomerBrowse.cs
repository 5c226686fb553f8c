using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Browses
{
    /// <summary>
    /// Customer browse for allocation that hands each pass to the allocation download through the
    /// after-browse delegate.
    /// </summary>
    public class SLAllocationCustomerBrowse : CustomersBrowse
    {
        public SLAllocationCustomerBrowse(Func<Prilelia.DTO.Base.Models.BrowseGetDataArgs, List<object>> getDataFunc, Func<List<Prilelia.DTO.Base.MetaData.BrowseMetadata>> metadataFunc, Action<BasicBrowseViewModel, int> ifAllMethodToInvoke,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(getDataFunc, metadataFunc, ifAllMethodToInvoke, browseExceleratorBaseParams, "SLAllocationCustomerBrowse")
        {

        }

        /// <summary>
        /// Left empty on purpose: clearing the rows makes the allocation validation run cell
        /// selection again and disrupts saving, so the ranges are kept.
        /// </summary>
        protected override void ClearRanges()
        {
            //Did this because of the allocation validation code -  - doesn't like the clearing out of the rows an makes the cell select run again which screws up the saving.
        }
    }
}
