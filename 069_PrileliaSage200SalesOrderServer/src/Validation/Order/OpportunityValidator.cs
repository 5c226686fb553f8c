/*
 * Accepts every sales order header unconditionally, because InternalValidate returns true without
 * inspecting the DTO.
 */
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Order
{
    public class OpportunityValidator : DTOValidatorBase<SalesOrderDTOBase>
    {
        protected override bool InternalValidate(SalesOrderDTOBase objectToValidate)
        {
            return true;
        }
    }
}
