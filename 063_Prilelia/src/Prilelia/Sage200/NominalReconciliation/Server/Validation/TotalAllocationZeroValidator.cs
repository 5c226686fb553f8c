/*
 * Requires the allocated amounts across all items of a reconciliation to sum to exactly zero.
 */
namespace Prilelia.Sage200.NominalReconciliation.Server.Validation
{
    using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
    using Prilelia.Sage200.Server.Validation;
    using System;

    public class TotalAllocationZeroValidator : DTOValidatorBase<NominalReconciliationDTO>
    {
        private INominalReconciliationSDAO _NominalReconciliationSDAO;

        public TotalAllocationZeroValidator(INominalReconciliationSDAO nominalReconciliationSDAO)
        {
            if (nominalReconciliationSDAO == null)
            {
                throw new ArgumentNullException("nominalReconciliationSDAO");
            }
        
            _NominalReconciliationSDAO = nominalReconciliationSDAO;
        }

        protected override bool InternalValidate(NominalReconciliationDTO objectToValidate)
        {
            // Example: allocations 50, -30 and -20 sum to 0 and pass, while 50 and -30 leave 20
            // and fail. An empty item list keeps the total at 0 and passes.
            Decimal? allocateTotal=0;
            foreach (NominalReconciliationDetailDTO nominalReconciliationDetailDTO in
                objectToValidate.NominalReconciliationItemList)
            {
                // Each item needs an AllocatedAmount, because a null one throws
                // InvalidOperationException.
                allocateTotal += nominalReconciliationDetailDTO.AllocatedAmount.Value;
            }

            if (allocateTotal != 0)
            {
                // The message is keyed by the session ID, not by any single item.
                AddMessage("NominalReconciliationDetailValidator.AllocateAmountSum",
                    objectToValidate.SessionID.ToString());
                return false;
            }
            return true;
        }
    }
}
