/*
 * Loads tax settlement credit notes from the sheet and sets CanOverWrite on every loaded account
 * allocation before returning them.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;

namespace Prilelia.Excelerator.Sage200.Services.TaxSettlement
{
    public class TaxSettlementExceleratorService : ExceleratorServicesBase
    {
        public TaxSettlementExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }

        protected override Prilelia.DTO.Base.MainBusinessDTO InternalLoadSheet()
        {
            try
            {
                var credits = SpreadsheetIOAPI.LoadSheet<TaxSettlementCreditNoteBaseDTO>();
                // A null or empty allocation list skips the loop, and the credit note is still
                // returned.
                if (credits.TraderAllocationList != null && credits.TraderAllocationList.Count > 0)
                {
                    foreach (var customer in credits.TraderAllocationList)
                    {
                        customer.CanOverWrite = true;
                    }
                }
                return credits;
            }
            finally
            {
                // This runs even if loading throws, so the progress display is hidden whether the
                // load succeeds or fails.
                this.HideProgress();
            }
        }
    }
}
