/*
 * Checks a comment-type order line and copies its values onto the Sage comment line behind it.
 * ValidateLine first checks the item description, and a blank one adds a message and returns false
 * before any Sage field is written. Otherwise it writes the description, then copies the two
 * display flags only when they are supplied. ValidatorFor reports LineType.Comment to the base
 * class.
 */
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using System;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    public class CommentLineTypeValidator : LineBaseValidator<OrderCommentDTO>
    {
        public CommentLineTypeValidator(IValidatorServiceAggregate validatorServiceAggregate)
             : base(validatorServiceAggregate)
        {

        }

        protected override LineType ValidatorFor
        {
            get
            {
                return LineType.Comment;
            }
        }

        protected override bool ValidateLine(OrderCommentDTO objectToValidate)
        {
            // The cast expects SageObject to be a SOPCommentLine, and any other object throws
            // InvalidCastException here.
            Sage.Accounting.SOP.SOPCommentLine sage = (Sage.Accounting.SOP.SOPCommentLine)objectToValidate.SageObject;

            if (!ValidateItemDescription(objectToValidate.ItemDescription))
                return false;

            sage.ItemDescription = objectToValidate.ItemDescription;

            // A null ShowOnAccountDocs leaves the Sage line's current ShowOnCustomerDocs value as
            // it is.
            if (objectToValidate.ShowOnAccountDocs != null)
            {
                sage.ShowOnCustomerDocs = ((bool)objectToValidate.ShowOnAccountDocs);
            }

            if (!String.IsNullOrWhiteSpace(objectToValidate.ShowOnPickingList))
            {
                // Only the first character counts, in any case: "yes" or "y" shows the line on the
                // picking slip, while "No" or "X" hides it.
                if (char.ToUpper(objectToValidate.ShowOnPickingList[0]).ToString() == "Y")
                {
                    sage.ShowOnPickingListType = Sage.Accounting.SOP.SOPShowOnPickingListEnum.ShowOnPickingSlip;
                }
                else
                {
                    sage.ShowOnPickingListType = Sage.Accounting.SOP.SOPShowOnPickingListEnum.DontShowOnPickingSlip;
                }
            }

            return true;
        }

        /// <summary>
        /// Cannot process order line where the Item Description is blank
        /// </summary>
        /// <param name="itemDescription"></param>
        /// <returns></returns>

        private bool ValidateItemDescription(string itemDescription)
        {

            // A description of only spaces counts as blank and fails with the
            // "ItemDescriptionRequired" message.
            if (String.IsNullOrWhiteSpace(itemDescription))
            {
                this.AddMessage("ItemDescriptionRequired");
                return false;
            }

            return true;
        }
    }
}
