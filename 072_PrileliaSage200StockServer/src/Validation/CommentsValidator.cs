/*
 * Copies the despatch note and picking list comments from the DTO onto the Sage stock item. A
 * field is left alone when the DTO value is null or its trimmed text already equals the stored
 * comment. A SageAccountingException becomes a validation message and a false result.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    public class CommentsValidator : DTOValidatorBase<StockDto>
    {
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            var stockItem = (StockItem)objectToValidate.SageObject;

            try
            {
                if (objectToValidate.CommentDespatchNote != null)
                {
                    if ((objectToValidate.CommentDespatchNote.Trim() ?? "") !=
                        (stockItem.DefaultDespatchNoteComment ?? ""))
                    {
                        // The stored value is the untrimmed text passed through
                        // ReplaceNewLineCharacter; the trimmed form is used only for the
                        // comparison.
                        stockItem.DefaultDespatchNoteComment = objectToValidate.CommentDespatchNote.ReplaceNewLineCharacter();
                    }
                }

                if (objectToValidate.CommentPickingList != null)
                {
                    if ((objectToValidate.CommentPickingList.Trim() ?? "") !=
                        (stockItem.DefaultPickingListComment ?? ""))
                    {
                        stockItem.DefaultPickingListComment = objectToValidate.CommentPickingList.ReplaceNewLineCharacter();
                    }
                }

                return true;
            }
            catch (SageAccountingException ex)
            {
                AddMessage(ex.Message);
                return false;
            }
        }
    }
}
