/*
 * Checks a comment (message) order line and copies its fields onto the Sage comment line carried
 * by the DTO. A blank description stops validation with a message before anything is written. The
 * customer-docs flag and the picking-list setting are copied only when they are supplied.
 */
using Sage.Accounting.DataAccess;
using Sage.Accounting.SOP;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Detail
{
    //***********************************************************
    // This class  is used for only those objects of type OrderCommentDTO 
    // which has its lineType = Message.
    //************************************************************
    public class CommentLineTypeValidator : LineBaseValidator<OrderCommentDTO>
    {
        protected override LineType ValidatorFor
        {
            get
            {
                return LineType.Message;
            }
        }

        protected override bool ValidateLine(OrderCommentDTO objectToValidate)
        {
            // The explicit cast expects SageObject to be an SOPCommentLine; any other type throws
            // InvalidCastException.
            SOPCommentLine commentLine = (SOPCommentLine)objectToValidate.SageObject;
            
            if(!ValidateItemDescription(objectToValidate.ItemDescription))
                return false;
            
            commentLine.ItemDescription = objectToValidate.ItemDescription;
            
            if (objectToValidate.ShowOnAccountDocs.HasValue)
                commentLine.ShowOnCustomerDocs = objectToValidate.ShowOnAccountDocs.Value;

            // Set Show on Pick Type
            if (!string.IsNullOrWhiteSpace(objectToValidate.ShowOnPickingList))
            {
                // The check is case-insensitive, so "y" or "Y" gives Yes, and any other non-blank
                // value gives No; for example, "yes" becomes "YES", which is not "Y", so it gives
                // No.
                if (objectToValidate.ShowOnPickingList.ToUpper() == "Y")
                    commentLine.ShowOnPickingListType = SOPShowOnPickingListEnum.Yes;
                else
                    commentLine.ShowOnPickingListType = SOPShowOnPickingListEnum.No;
            }
            return true;
        }

        private bool ValidateItemDescription(string itemDescription)
        {
            // Null, empty or whitespace-only text adds ItemDescriptionRequired and fails the line.
            if (string.IsNullOrWhiteSpace(itemDescription))
            {
                AddMessage("ItemDescriptionRequired", null);
                return false;
            }
            return true;
        }
    }
}
