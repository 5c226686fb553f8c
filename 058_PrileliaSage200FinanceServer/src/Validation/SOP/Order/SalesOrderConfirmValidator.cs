/*
 * Confirms a sales order, quotation or return against Sage before it is saved, and turns Sage's
 * confirm and line-removal exceptions into user warnings or allowed warnings. InternalValidate
 * locks the Sage object and attaches new untouched lines. It then calls Confirm repeatedly through
 * ValidateSOPItem until it either passes or hits an exception the handler declines, and finally
 * removes the lines marked deleted. Warnings answered by the user come back through
 * OnWarningIgnored, which sets the hold status. State is shared through the DTO's flags and Sage's
 * AllowableWarnings registry, where each allowed warning type lets the next retry go further.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    public class SalesOrderConfirmValidator : DTOWarningValidator<SalesOrderDTOBase>
    {
        /// <summary>
        /// These ids are passed to CreateWarningMessageDTO and matched again in OnWarningIgnored,
        /// so both places must use the same constants.
        /// </summary>
        private const string OverCreditLimitMessageId = "OverCreditLimit";
        private const string OverrideCreditLimitOnHoldMessageId = "OverrideCreditLimitOnHold";

        public SalesOrderConfirmValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        /// <summary>
        /// Steps run in a fixed order: skip ignored DTOs, lock, attach new lines, confirm, then
        /// delete lines. Lines must be attached before Confirm so they are part of the confirmed
        /// document.
        /// </summary>
        protected override bool InternalValidate(SalesOrderDTOBase objectToValidate)
        {
            if (objectToValidate.IsIgnored)
            {
                return true;
            }

            if (objectToValidate.SageObject == null)
            {
                throw new Exception("Sage object required.");
            }
            var returnValue = true;
            SOPOrderReturn sopOrderReturn = null;
            // Starts a fresh parameter list for any message added during this run.
            MessageParameters = new List<string>();
            sopOrderReturn = (SOPOrderReturn)objectToValidate.SageObject;
            // The lock is stored on the DTO, so it stays held after this method returns.
            sopOrderReturn.IsDirty = true;
            objectToValidate.SageActiveLock = Sage.Accounting.Application.Lock(sopOrderReturn);

            foreach (SalesOrderItemDTO detailsDto in objectToValidate.Children)
            {
                // Only new lines that have not been edited, deleted or ignored are attached here.
                if (detailsDto.IsNew && !detailsDto.IsDirty && !detailsDto.IsDeleted && !detailsDto.IsIgnored)
                {
                    // The line's status is forced to New only for the Add call and then restored,
                    // so the line keeps its original flags once it is attached.
                    ObjectStatusFlags tempStatusFlags = ((SOPOrderReturnLine)detailsDto.SageObject).Status;

                    ((SOPOrderReturnLine)detailsDto.SageObject).Status = ObjectStatusFlags.New;
                    sopOrderReturn.Lines.Add(detailsDto.SageObject);
                    ((SOPOrderReturnLine)detailsDto.SageObject).Status = tempStatusFlags;
                }
            }

            // A failed confirm returns at once, so no deleted lines are removed.
            if (!ValidateSOPItem(objectToValidate))
            {
                return false;
            }

            // HasDetailLines returns true unless a subclass overrides it. DeleteLines can only
            // turn this result to false.
            returnValue = HasDetailLines(objectToValidate);

            if (!DeleteLines(sopOrderReturn, objectToValidate))
            {
                returnValue = false;
            }

            return returnValue;
        }

        /// <summary>
        /// Users allowed to override credit holds get a Yes/No choice; other users get a warning
        /// with no options. Both versions pass the account and document type as parameters. The
        /// result is used as a case guard in HandleValidateOrderException, where true means Confirm
        /// is retried.
        /// </summary>
        public virtual bool CreateCreditOverLimitWarning(SalesOrderDTOBase objectToValidate, SOPOrderReturn sopOrder)
        {
            WarningMessageDTO warning;
            if (sopOrder.SOPUserPermission.OverrideCreditHolds)
            {
                List<WarningOption> options = new List<WarningOption>
                {
                    new WarningOption("Yes", "Yes"),
                    new WarningOption("No", "No")
                }.ToList();
                warning = CreateWarningMessageDTO(
                    objectToValidate,
                    OverrideCreditLimitOnHoldMessageId,
                    new[] { objectToValidate.Account, OverCreditLimitDocumentType },
                    options);
            }
            else
            {
                warning = CreateWarningMessageDTO(
                    objectToValidate,
                    OverCreditLimitMessageId,
                    new[] { objectToValidate.Account, OverCreditLimitDocumentType },
                    null);
            }

            if (IgnoreWarning(objectToValidate, warning))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Both message ids register the credit-limit and Ex20301 exceptions as allowable on the
        /// order, so the retried Confirm does not raise them again. The plain over-limit warning
        /// always puts the order on hold.
        /// </summary>
        protected override void OnWarningIgnored(
            WarningOption optionChosen,
            WarningMessageDTO warning,
            SalesOrderDTOBase objectToValidate)
        {
            if (warning.MessageId == OverCreditLimitMessageId)
            {
                objectToValidate.IsStatusChanged = true;
                var sopOrder = objectToValidate.SageObject as SOPOrderReturn;
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, typeof(CustomerHasExceededCreditLimitException));
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, typeof(Ex20301Exception));
                sopOrder.DocumentStatus = DocumentStatusEnum.OnHold;
                objectToValidate.OnHold = "Y";
                objectToValidate.IsOrderOnHold = true;
            }

            if (warning.MessageId == OverrideCreditLimitOnHoldMessageId)
            {
                objectToValidate.IsStatusChanged = true;
                var sopOrder = objectToValidate.SageObject as SOPOrderReturn;
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, typeof(CustomerHasExceededCreditLimitException));
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, typeof(Ex20301Exception));

                // The option id is trimmed and upper-cased before comparing, so " yes " makes the
                // order active. A null option, a null id or "No" leaves it on hold.
                if (optionChosen != null && optionChosen.Id != null && optionChosen.Id.Trim().ToUpperInvariant().Equals("YES"))
                {
                    sopOrder.DocumentStatus = DocumentStatusEnum.Active;
                    objectToValidate.OnHold = "N";
                    objectToValidate.IsOrderOnHold = false;
                    return;
                }

                sopOrder.DocumentStatus = DocumentStatusEnum.OnHold;
                objectToValidate.OnHold = "Y";
                objectToValidate.IsOrderOnHold = true;
            }
        }

        /// <summary>
        /// Sent as the second message parameter of both credit warnings; subclasses can return a
        /// different word.
        /// </summary>
        public virtual string OverCreditLimitDocumentType => "Order";

        /// <summary>
        /// Hook for subclasses; the base version never fails.
        /// </summary>
        protected virtual bool HasDetailLines(SalesOrderDTOBase objectToValdate)
        {
            return true;
        }

        /// <summary>
        /// Each deleted child line is removed in a retry loop. Every known warning exception is
        /// registered as allowed and RemoveLine is tried again. Any other Sage exception records a
        /// Generic message, abandons that line and makes the result false, but the remaining lines
        /// are still processed.
        /// </summary>
        protected virtual bool DeleteLines(SOPOrderReturn order, SalesOrderDTOBase objectToValidate)
        {
            var returnValue = true;
            var confirmedLineWarningIgnored = false;

            foreach (SalesOrderItemDTO detailsDto in objectToValidate.Children)
            {
                // Reset for each line so an Ex20284 on one line does not carry over to the next.
                confirmedLineWarningIgnored = false;

                if (detailsDto.IsDeleted)
                {
                    var item = (SOPOrderReturnLine)detailsDto.SageObject;
                    while (true)
                    {
                        try
                        {
                            item.RemoveLine(confirmedLineWarningIgnored);
                            break;
                        }
                        catch (Ex20471Exception)
                        {
                            Sage.Accounting.Application.AllowableWarnings.Add(item, typeof(Ex20471Exception));
                        }
                        catch (Ex21350Exception)
                        {
                            // These two warnings are allowed on the parent order rather than on
                            // the line.
                            Sage.Accounting.Application.AllowableWarnings.Add(item.SOPOrderReturn, typeof(Ex21350Exception));
                        }
                        catch (Ex21369Exception)
                        {
                            Sage.Accounting.Application.AllowableWarnings.Add(item.SOPOrderReturn, typeof(Ex21369Exception));
                        }
                        catch (LineHasAllocatedStockException)
                        {
                            Sage.Accounting.Application.AllowableWarnings.Add(item, typeof(LineHasAllocatedStockException));
                        }
                        catch (Ex20284Exception)
                        {
                            // The next RemoveLine call is made with the confirmed-line flag set to
                            // true.
                            confirmedLineWarningIgnored = true;
                        }
                        catch (SageAccountingException ex)
                        {
                            AddMessage("Generic", ex.Message);
                            returnValue = false;
                            break;
                        }
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Repeats Confirm until it passes, returning true, or until HandleValidateOrderException
        /// declines an exception, returning false. Each handled exception adds an allowed warning
        /// or status change, so a later pass can get further.
        /// </summary>
        private bool ValidateSOPItem(SalesOrderDTOBase objectToValidate)
        {
            var reValidate = true;

            while (reValidate)
            {
                try
                {
                    InternalValidateOrder(objectToValidate);
                    // For an SOPOrder whose credit limit is exceeded, that is not on hold and has
                    // no allowance, the exception is thrown here so it goes through the same
                    // handler as Sage's own.
                    if (objectToValidate.SageObject is SOPOrder sopOrder)
                    {
                        var hasCreditLimitExceededWarning =
                            Sage.Accounting.Application.AllowableWarnings.IsAllowed(
                                sopOrder,
                                typeof(CustomerHasExceededCreditLimitException));
                        if (sopOrder.IsCreditLimitExceeded && !hasCreditLimitExceededWarning
                                                           && sopOrder.DocumentStatus != DocumentStatusEnum.OnHold)
                        {
                            throw new CustomerHasExceededCreditLimitException();
                        }
                    }

                    reValidate = false;
                }
                catch (SageAccountingException ex)
                {
                    reValidate = HandleValidateOrderException(objectToValidate, ex);
                    if (!reValidate)
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Returns true when Confirm should be retried. Case order matters. A header-only update
        /// with a changed status allows the credit warnings silently; otherwise the user is warned.
        /// </summary>
        private bool HandleValidateOrderException(SalesOrderDTOBase objectToValidate, SageAccountingException ex)
        {
            var order = (SOPOrderReturn)objectToValidate.SageObject;
            switch (ex)
            {
                case CustomerHasExceededCreditLimitException _ when objectToValidate.IsHeaderOnly && objectToValidate.IsStatusChanged:
                case Ex20301Exception _ when objectToValidate.IsHeaderOnly && objectToValidate.IsStatusChanged:
                    Sage.Accounting.Application.AllowableWarnings.Add(
                        order,
                        typeof(CustomerHasExceededCreditLimitException));
                    Sage.Accounting.Application.AllowableWarnings.Add(order, typeof(Ex20301Exception));
                    return true;
                // This path registers no allowable warnings itself; OnWarningIgnored registers
                // them for the same message ids.
                case CustomerHasExceededCreditLimitException _ when CreateCreditOverLimitWarning(objectToValidate, order):
                case Ex20301Exception _ when CreateCreditOverLimitWarning(objectToValidate, order):
                    return true;
                // Ex20235 is shown as a Generic Yes/No warning carrying Sage's message, and it is
                // allowed only if that warning is ignored.
                case Ex20235Exception ex20235Exception
                    when IgnoreWarning(
                        objectToValidate,
                        "Generic",
                        new[] { ex20235Exception.Message },
                        new List<WarningOption>
                        {
                            new WarningOption("Yes", "Yes"),
                            new WarningOption("No", "No")
                        }.ToList()):
                    Sage.Accounting.Application.AllowableWarnings.Add(order, typeof(Ex20235Exception));
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Chooses the Confirm call by DTO type: quotations and returns use Confirm(true), and
        /// every other DTO is treated as an SOPOrder.
        /// </summary>
        protected virtual void InternalValidateOrder(SalesOrderDTOBase objectToValidate)
        {
            if (objectToValidate is QuotationDTO)
            {
                ((SOPQuote)objectToValidate.SageObject).Confirm(true);
            }
            else if (objectToValidate is ReturnDTO)
            {
                ((SOPReturn)objectToValidate.SageObject).Confirm(true);
            }
            else
            {
                ((SOPOrder)objectToValidate.SageObject).Confirm(true, false);
            }
        }
    }
}
