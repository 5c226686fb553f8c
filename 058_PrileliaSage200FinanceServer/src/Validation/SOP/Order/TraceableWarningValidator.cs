using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using System;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    /// <summary>
    /// Validator to handle warnings received from post.
    /// </summary>
    public class TraceableWarningValidator : DTOWarningValidator<SalesOrderDTOBase>
    {
        public TraceableWarningValidator(IValidatorServiceAggregate validatorServiceAggregate)
             : base(validatorServiceAggregate)
        {
        }

        /// <summary>
        /// Validates an object that is of type T.
        /// </summary>
        /// <param name="objectToValidate">The object to validate. Object has to be of type T, or be able to
        /// be cast to the type T, otherwise an exception will be thrown.</param>
        /// <returns>
        /// A boolean that indicates the result of the validation, true indicates the validation was successful,
        /// false indicates the validation failed.
        /// </returns>
        protected override bool InternalValidate(SalesOrderDTOBase objectToValidate)
        {
            // The cast assumes the DTO always wraps a SOPOrderReturn; any other Sage object throws
            // InvalidCastException, which the catch below does not handle.
            Sage.Accounting.SOP.SOPOrderReturn order = (Sage.Accounting.SOP.SOPOrderReturn)objectToValidate.SageObject;

            try
            {
                // Post is attempted here so that an allocation warning surfaces during validation
                // rather than at save time. Any exception other than Ex20581Exception propagates
                // to the caller.
                order.Post();
                return true;
            }
            catch (Sage.Accounting.Exceptions.Ex20581Exception)
            {
                // The allocation warning is only tolerated when the DTO has opted to ignore
                // "AllocationException"; otherwise the order fails validation.
                if (!IgnoreWarning(objectToValidate, "AllocationException"))
                {
                    return false;
                }
                else
                {
                    //Loop through the order lines and add their traceable allocation adjustments to the allowable warnings
                    foreach (Sage.Accounting.SOP.SOPOrderReturnLine line in order.Lines)
                    {
                        // Only standard item lines carry a traceable allocation adjustment, so
                        // other line types are skipped before the cast below.
                        if (line.LineType == Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard)
                        {
                            // Registering each adjustment against Ex20581Exception lets a later
                            // post accept the same warning instead of throwing again.
                            Sage.Accounting.Application.AllowableWarnings.Add(
                                ((Sage.Accounting.SOP.SOPStandardItemLine)line).TraceableAllocationAdjustment,
                                typeof(Ex20581Exception));
                        }
                    }

                    // Returns true even though this Post call threw, so the order is not posted
                    // here and must be written again later.
                    return true;
                }
            }
        }
    }
}
