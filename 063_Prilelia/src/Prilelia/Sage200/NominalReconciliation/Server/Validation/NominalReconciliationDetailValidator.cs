/*
 * Validates single NominalReconciliationDetailDTO objects. It is the only member of the
 * nominalReconciliationDetailValidationGroup registered in ObjectBindings.
 */
namespace Prilelia.Sage200.NominalReconciliation.Server.Validation
{
    using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
    using Prilelia.Sage200.Server.Validation;
    using System;

    public class NominalReconciliationDetailValidator : DTOValidatorBase<NominalReconciliationDetailDTO>
    {
        private INominalReconciliationSDAO _NominalReconciliationSDAO;

        /// <summary>
        /// A null SDAO throws ArgumentNullException.
        /// </summary>
        public NominalReconciliationDetailValidator(INominalReconciliationSDAO nominalReconciliationSDAO)
        {
            if (nominalReconciliationSDAO == null)
            {
                throw new ArgumentNullException("nominalReconciliationSDAO");
            }

            _NominalReconciliationSDAO = nominalReconciliationSDAO;
        }

        protected override bool InternalValidate(NominalReconciliationDetailDTO objectToValidate)
        {
            // Every detail passes and no message is added.
            return true;
        }
    }
}
