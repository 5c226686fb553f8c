/*
 * Loads the purchase ledger allocation sheet into a PurchaseAllocationBaseDTO. Before reading, it
 * checks the cached range group status against the cached Excel metadata. The finally block hides
 * the progress display whether loading succeeds or throws.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Types;

namespace Prilelia.Excelerator.Sage200.Services.PurchaseLedgerAllocation
{
    public class PurchaseLedgerAllocationExceleratorService : ExceleratorServicesBase
    {
        public PurchaseLedgerAllocationExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }


        protected override MainBusinessDTO InternalLoadSheet()
        {
            try
            {
                var info = RangeGroupStatusCache.GetData();
                // The range sizes are checked against the metadata before the sheet is read.
                info.CheckRangeSizes(ExcelMetaDataCache.GetData());


                var model = SpreadsheetIOAPI.LoadSheet<PurchaseAllocationBaseDTO>();

                HideProgress();

                return model;
            }
            finally
            {
                HideProgress();
            }
        }
    }
}
