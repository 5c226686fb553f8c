/*
 * Validates a nominal reconciliation DTO by checking its account in two steps and stopping at the
 * first failure. A blank account reference fails, and so does a reference that the nominal account
 * data-access object cannot resolve together with the cost centre and department. Each failure
 * records a keyed message through AddMessage and returns false.
 */
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using System;

namespace Prilelia.Sage200.NominalReconciliation.Server.Validation
{
    public class NominalReconciliationAccountValidator : DTOValidatorBase<NominalReconciliationDTO>
    {
        private INominalAccountSDAO _nominalAccountSDAO;

        public NominalReconciliationAccountValidator(INominalAccountSDAO nominalAccountSDAO)
        {
            // A null data-access object is rejected here, so InternalValidate can call it without
            // checking.
            _nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException(nameof(nominalAccountSDAO));
        }

        protected override bool InternalValidate(NominalReconciliationDTO objectToValidate)
        {
            if (string.IsNullOrWhiteSpace(objectToValidate.AccountReference))
            {
                // The message gets the session narrative rather than the empty reference.
                AddMessage("NominalReconciliationAccountValidator.InvalidAccount", objectToValidate.SessionNarrative);
                return false;
            }

            // A null result means that no nominal code matches this exact reference, cost centre
            // and department.
            if (_nominalAccountSDAO.FetchNominalCodeObject(objectToValidate.AccountReference, objectToValidate.CostCentre, objectToValidate.Department) == null)
            {
                AddMessage("NominalReconciliationAccountValidator.InvalidAccountRef", objectToValidate.AccountReference);
                return false;
            }

            return true;
        }

    }
}
