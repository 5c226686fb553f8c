/*
 * Loads a sales allocation sheet. It checks cached range sizes against cached metadata, reads the
 * sheet as a SalesAllocationBaseDTO, and hides the progress display whether loading succeeds or
 * throws.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;

namespace Prilelia.Excelerator.Sage200.Services.SalesLedgerAllocation
{
    public class SalesLedgerAllocationExceleratorService : ExceleratorServicesBase
    {
        public SalesLedgerAllocationExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(
            servicesBaseParams)
        {
        }

        protected override Prilelia.DTO.Base.MainBusinessDTO InternalLoadSheet()
        {
            try
            {
                // Runs before the load, so an exception here stops the read; the finally block
                // still hides progress.
                RangeGroupStatusCache.GetData().CheckRangeSizes(ExcelMetaDataCache.GetData());
                var allocation = SpreadsheetIOAPI.LoadSheet<SalesAllocationBaseDTO>();
                HideProgress();
                return allocation;
            }
            finally
            {
                HideProgress();
            }
        }
    }
}
