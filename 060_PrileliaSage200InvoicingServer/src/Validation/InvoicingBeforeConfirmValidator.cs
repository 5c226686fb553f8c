/*
 * Checks an invoice DTO just before confirming. Unless the whole document is ignored, it must have
 * at least one line that is not ignored, and it must always have at least one non-ignored line
 * that is not a comment.
 */
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Invoicing.Server.Validation
{
    public class InvoicingBeforeConfirmValidator : Prilelia.Sage200.Server.Validation.DTOValidatorBase<InvoiceDTO>
    {
        protected override bool InternalValidate(InvoiceDTO objectToValidate)
        {
            if (!objectToValidate.IsIgnored)
            {
                var isAny = objectToValidate.InvoiceItemList.Any(x => !x.IsIgnored);
                if (!isAny)
                {
                    AddMessage("NoDetailLinesFoundException", (string)null);
                    return false;
                }
            }

            // This check applies even to ignored documents, so a document that has only comment
            // lines fails with NoItemNeedsInvoicing.
            var isAnyValid = objectToValidate.InvoiceItemList.Any(x => !x.IsIgnored && x.LineType != LineType.Comment);
            if (!isAnyValid)
            {
                AddMessage("NoItemNeedsInvoicing", (string)null);
                return false;
            }

            return true;
        }
    }
}
