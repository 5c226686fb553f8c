/*
 * Closes the generic free-text line validator over OrderFreeTextDTO, so order free-text lines are
 * checked entirely by the base class logic.
 */
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    /// <summary>
    /// Validates Sales Order Details for FreeText (With Tax Codes)
    /// </summary>
    public class FreeTextLineTypeValidator : FreeTextLineTypeValidator<OrderFreeTextDTO>
    {
        /// <summary>
        /// Passes all three dependencies unchanged to the base constructor and keeps no state here.
        /// </summary>
        public FreeTextLineTypeValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            ISOPDAOBase salesOrderSdao,
            ITaxCodesAndTypesSDAO taxSdao) : base(validatorServiceAggregate, salesOrderSdao, taxSdao)
        {
        }
    }
}
