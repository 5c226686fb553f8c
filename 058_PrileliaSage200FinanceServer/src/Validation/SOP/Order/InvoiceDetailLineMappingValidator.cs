/*
 * Applies the order-processing detail line mapping validation to invoice item lines, adding
 * nothing beyond passing the validator service aggregate to the base class.
 */
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    public class InvoiceDetailLineMappingValidator : OPDetailLineMappingValidator<InvoiceItemDTO>
    {
        public InvoiceDetailLineMappingValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
           
        }


    }
}
