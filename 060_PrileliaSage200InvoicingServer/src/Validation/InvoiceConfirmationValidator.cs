/*
 * Confirms an invoice or credit note before it is saved, on top of the shared sales order confirm
 * checks. It rejects documents that have no detail lines. It confirms the Sage object as a credit
 * note or an invoice according to the DTO document type. It removes the lines the DTO marks as
 * deleted, first deleting their invoice credit lines, and records any error from that as a message
 * rather than throwing it.
 */
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Invoicing.Server.Validation
{
    public class InvoiceConfirmationValidator : SalesOrderConfirmValidator
    {
        public InvoiceConfirmationValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
        }

        /// <summary>
        /// Any child counts, even one marked deleted, so only a DTO with no children at all fails.
        /// </summary>
        protected override bool HasDetailLines(SalesOrderDTOBase objectToValdate)
        {
            if (objectToValdate.Children.Count == 0)
            {
                AddMessage("NoDetailLinesFoundException");
                return false;
            }

            return true;
        }

        protected override void InternalValidateOrder(SalesOrderDTOBase objectToValidate)
        {
            // SageObject must already be the matching Sage type, a credit note return or an
            // invoice order, or the cast throws; a null IsOrderOnHold confirms the invoice as not
            // on hold.
            if (((InvoiceDTO)objectToValidate).DocumentType == "CreditNote")
                ((SOPCreditNoteReturn)objectToValidate.SageObject).Confirm(true);
            else
                ((SOPInvoiceOrder)objectToValidate.SageObject).Confirm(true, objectToValidate.IsOrderOnHold.HasValue && objectToValidate.IsOrderOnHold.Value);
        }

        /// <summary>
        /// Processes the lines flagged IsDeleted and keeps going after a failure: a bad line
        /// records its message and makes the result false, while later lines are still tried.
        /// </summary>
        protected override bool DeleteLines(SOPOrderReturn order, SalesOrderDTOBase objectToValidate)
        {
            var validConfirm = true;
            foreach (SalesOrderItemDTO sTkItemDTO in objectToValidate.Children)
            {
                if (sTkItemDTO.IsDeleted)
                {
                    var sopOrderReturnLine = (SOPOrderReturnLine)sTkItemDTO.SageObject;
                    try
                    {
                        // Registers warning types as allowable for this order so that deleting
                        // credit lines and removing the line do not stop on them; the RemoveLine
                        // warning is withdrawn straight afterwards.
                        Application.AllowableWarnings.Add(order, typeof(Ex21178Exception));
                        for (int i = 0, last = sopOrderReturnLine.InvoiceCreditLines.Count - 1; i <= last; i++)
                        {
                            sopOrderReturnLine.InvoiceCreditLines[i].Delete();
                        }

                        Application.AllowableWarnings.Add(order, typeof(Ex20284Exception));
                        sopOrderReturnLine.RemoveLine(false);
                        Application.AllowableWarnings.Delete(order, typeof(Ex20284Exception));
                        // Order totals are recalculated after each removed line.
                        order.CalculateValues();
                    }
                    catch (System.Exception ex)
                    {
                        AddMessage(ex.Message);
                        validConfirm = false;
                    }
                }
            }
            return validConfirm;
        }

        public override string OverCreditLimitDocumentType => "Invoice";
    }
}
