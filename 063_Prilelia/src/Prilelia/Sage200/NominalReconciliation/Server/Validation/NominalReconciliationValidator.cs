/*
 * Confirms that a non-zero SessionID refers to an existing reconciliation record for the DTO's
 * nominal code. The code is resolved through INominalAccountSDAO, then the stored reconciliation
 * records are queried by the code's NLNominalAccount and the session. A missing code and a missing
 * record both fail with the same session message.
 */
namespace Prilelia.Sage200.NominalReconciliation.Server.Validation
{
    using Prilelia.Sage200.Finance.Server.NominalLedger;
    using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
    using Prilelia.Sage200.Server.Validation;
    using System;
    using Prilelia.Sage200.Finance.Server.NominalReconciliation;
    using Sage.Accounting.NominalLedger;

    public class NominalReconciliationValidator : DTOValidatorBase<NominalReconciliationDTO>
    {
        private INominalAccountSDAO _NominalAccountSDAO;

        /// <summary>
        /// A null SDAO throws ArgumentNullException.
        /// </summary>
        public NominalReconciliationValidator(INominalAccountSDAO nominalAccountSDAO)
        {
            if (nominalAccountSDAO == null)
            {
                throw new ArgumentNullException("nominalAccountSDAO");
            }

            _NominalAccountSDAO = nominalAccountSDAO;
        }

        protected override bool InternalValidate(NominalReconciliationDTO objectToValidate)
        {
            // A SessionID of 0 passes without any lookup.
            if (objectToValidate.SessionID != 0)
            {
                NominalCode nominalCode = _NominalAccountSDAO.FetchNominalCodeObject(objectToValidate.AccountReference,
                    objectToValidate.CostCentre, objectToValidate.Department);

                if (nominalCode == null)
                {
                    AddMessage("NominalReconciliationValidator.NominalReconciliationSession",
                        objectToValidate.SessionID.ToString());
                    return false;
                }

                PersistentPrileliaNLReconciliations persistentPrileliaNLReconciliations =
                    new PersistentPrileliaNLReconciliations();

                // Both filters are added before First is read, so the query matches only records
                // for this nominal account and this session.
                persistentPrileliaNLReconciliations.Query.Filters.Add(new Sage.ObjectStore.Filter()
                    { Name = "NLNominalAccount", Value = nominalCode.NLNominalAccount });
                persistentPrileliaNLReconciliations.Query.Filters.Add(new Sage.ObjectStore.Filter()
                    { Name = "Session", Value = objectToValidate.SessionID });

                // First is null when no record matches. The message names the session ID, not the
                // account.
                if (persistentPrileliaNLReconciliations.First == null)
                {
                    AddMessage("NominalReconciliationValidator.NominalReconciliationSession",
                        objectToValidate.SessionID.ToString());
                    return false;
                }
            }
            return true;
        }
    }
}
