/*
 * Returns false at once for a DTO whose IsValid flag is already false, skipping every validator;
 * any other DTO goes through the base group's validation.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation
{
    public abstract class MasterSingleItemGroup : S200DTOValidatorGroup
    {
        protected override bool InternalValidate(BusinessDTO businessDTO)
        {
            if (!businessDTO.IsValid)
            {
                return false; // already failed (could be master builder DTO being added)
            }

            return base.InternalValidate(businessDTO);
        }
    }
}
