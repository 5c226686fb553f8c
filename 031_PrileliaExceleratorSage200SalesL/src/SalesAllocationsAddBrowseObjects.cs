/*
 * Fills in the browse (lookup) objects that sales allocation uses on spreadsheet metadata fields.
 * The base class assigns its objects first. This class then attaches the customer browse to the
 * Account field, unless that field already has one, and supplies the allocation details browse
 * through the detail-browse override. The constructor rejects null browse dependencies, so the
 * later calls can use them without checks.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation
{
    public class SalesAllocationsAddBrowseObjects : LedgerAllocationAddBrowseObjects<
        SalesBankAllocationDTO,
        SalesAllocationDTO,
        SalesAllocationDetailDTO>
    {
        private readonly SLAllocationCustomerBrowse _customerBrowse;
        private readonly AllocationDetails<SalesAllocationDTO, SalesAllocationDetailDTO> _allocationDetails;

        public SalesAllocationsAddBrowseObjects(ILedgerAllocationBrowseParams<SalesBankAllocationDTO, SalesAllocationDTO, SalesAllocationDetailDTO> allocationBrowseParams,
            SLAllocationCustomerBrowse customerBrowse, AllocationDetails<SalesAllocationDTO, SalesAllocationDetailDTO> allocationDetails)
            : base(allocationBrowseParams)
        {
            _customerBrowse = customerBrowse ?? throw new ArgumentNullException(nameof(customerBrowse));
            _allocationDetails = allocationDetails ?? throw new ArgumentNullException(nameof(allocationDetails));
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            base.AddBrowseObjects(exMetaDataList);
            // This flag is set on every call, including when the early return below leaves the
            // customer browse unattached.
            _customerBrowse.DontClearheaders = true;
            // Returning early keeps any browse object that is already on the Account field, such
            // as one set by the base call, instead of replacing it.
            if (FindItem<SalesAllocationDTO>(e => e.Account, exMetaDataList).BrowseObject != null) return;
            FindItem<SalesAllocationDTO>(e => e.Account, exMetaDataList).BrowseObject = _customerBrowse;
        }

        /// <summary>
        /// Returns the same injected instance on every call rather than creating a new browse.
        /// </summary>
        protected override IBrowse CreateDetailBrowseObject() => _allocationDetails;
    }
}
