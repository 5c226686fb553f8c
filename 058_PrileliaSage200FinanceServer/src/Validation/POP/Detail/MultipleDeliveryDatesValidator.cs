/*
 * Checks a purchase order detail line against its Sage line object. A missing Sage object throws.
 * Standard, free-text and charge lines go to PopulateMultipleDeliveryDates, together with the
 * detail DTO and the parent order's Sage object. Any other line type passes.
 */
namespace Prilelia.Sage200.Finance.Server.Validation.POP.Detail
{
    using System;

    using Prilelia.Sage200.Server.Types;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;

    using Sage.Accounting.POP;
    using Sage.Accounting.OrderProcessing;
    using Prilelia.Sage200.Server.Validation;

    public partial class MultipleDeliveryDatesValidator : DTOWarningValidator<PurchaseOrderDetailDTO>
    {
        public MultipleDeliveryDatesValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(PurchaseOrderDetailDTO objectToValidate)
        {
            // Starts true, so line types outside the three handled cases report valid without any
            // further check.
            var result = true;
            if (objectToValidate.SageObject == null)
            {
                throw new Exception("Sage Object not set");
            }
            LineTypeEnum lineType = ((POPOrderReturnLine)objectToValidate.SageObject).LineType;
            switch (lineType)
            {
                case LineTypeEnum.EnumLineTypeStandard:
                case LineTypeEnum.EnumLineTypeFreeText:
                case LineTypeEnum.EnumLineTypeCharge:

                    // The casts require the detail's Sage object to be a POPOrderReturnLine and
                    // the parent order DTO's Sage object to be a POPOrderReturn. Any other type
                    // throws InvalidCastException.
                    result = this.PopulateMultipleDeliveryDates((POPOrderReturnLine)objectToValidate.SageObject, objectToValidate, (POPOrderReturn)objectToValidate.OrderDTO.SageObject);
                    break;
            }
            return result;
        }
    }
}
