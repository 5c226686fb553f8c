/*
 * Ties the lines of a sales order DTO to the lines of its underlying Sage order. For a new order,
 * each DTO line simply gets a fresh Sage line of the matching kind. For an existing order, each
 * Sage line is visited in turn and handed to MapSageLineWithDTO. That method binds the Sage line
 * to the DTO line with the same 1-based LineNumber and checks that the two line types agree. When
 * no DTO line claims a Sage line, it may prompt through the warning mechanism and queue that line
 * for deletion. DTO lines left unbound afterwards become new Sage lines.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Application;
using Sage.Accounting.Exceptions;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Order
{
    public class DetailLineMappingValidator : DTOWarningValidator<SalesOrderDTO>
    {
        public DetailLineMappingValidator(IValidatorServiceAggregate validatorService) : base(validatorService)
        {
        }

        protected override bool InternalValidate(SalesOrderDTO objectToValidate)
        {
            // The DTO's SageObject must already hold an SOPOrderReturn, or the cast throws.
            SOPOrderReturn sopOrder = (SOPOrderReturn)objectToValidate.SageObject;
            bool result = true;
            this.MessageParameters = new List<string>();

            // A new order has no Sage lines to match, so LineNumber is never consulted, every DTO
            // line gets a fresh Sage line and the result is true.
            if (sopOrder.IsNewOrder)
            {
                for (int index = 0; index < objectToValidate.SalesOrderItemList.Count; index++)
                {
                    SalesOrderItemDTO salesOrderItemDTO = objectToValidate.SalesOrderItemList[index];
                    salesOrderItemDTO.SageObject = CreateSOPLine(salesOrderItemDTO, sopOrder);
                    salesOrderItemDTO.IsNew = true;
                }

                return true;
            }

            int numberOfSageOrderRows = sopOrder.Lines.Count;
            // iCurrent is 1-based to match DTO LineNumber values; the loop keeps going after a
            // failure so every Sage row is checked and its messages raised.
            for (int iCurrent = 1; iCurrent <= sopOrder.Lines.Count; iCurrent++)
            {
                SOPOrderReturnLine sopOrderReturnLine = sopOrder.Lines[iCurrent - 1];
                if (!MapSageLineWithDTO(iCurrent, numberOfSageOrderRows, sopOrderReturnLine, objectToValidate))
                {
                    result = false;
                }
            }

            // A DTO line that was neither bound to an existing Sage line (IsDirty) nor queued for
            // deletion is added as a new line, for example one with no LineNumber.
            foreach (SalesOrderItemDTO salesOrderItemDTO in objectToValidate.SalesOrderItemList)
            {
                if (salesOrderItemDTO.IsDeleted == false && salesOrderItemDTO.IsDirty == false)
                {
                    salesOrderItemDTO.SageObject = CreateSOPLine(salesOrderItemDTO, sopOrder);
                    salesOrderItemDTO.IsNew = true;
                }
            }

            return result;
        }

        /// <summary>
        /// Builds an unsaved Sage line whose class follows the DTO's LineType and attaches it to
        /// the order; any other LineType yields null.
        /// </summary>
        private SOPOrderReturnLine CreateSOPLine(SalesOrderItemDTO salesOrderItemDTO, SOPOrderReturn sopOrder)
        {
            switch (salesOrderItemDTO.LineType)
            {
                case LineType.Standard:
                    return new SOPStandardItemLine { SOPOrderReturn = sopOrder };
                case LineType.AdditionalCharge:
                    return new SOPAdditionalChargeLine { SOPOrderReturn = sopOrder };
                case LineType.FreeText:
                    return new SOPFreeTextLine { SOPOrderReturn = sopOrder };
                case LineType.Comment:
                    return new SOPCommentLine { SOPOrderReturn = sopOrder };
            }

            return null;
        }

        /// <summary>
        /// Binds the Sage row at 1-based currentIndex to the first DTO line carrying that
        /// LineNumber, returning false on a bad number, a type mismatch or a declined warning. A
        /// DTO line numbered above totalLinesInSage fails the row if it is reached before a match:
        /// with 3 Sage lines, DTO numbers 5 then 2 fail every row, while 2 then 5 let row 2 bind
        /// and fail rows 1 and 3.
        /// </summary>
        private bool MapSageLineWithDTO(int currentIndex, int totalLinesInSage, SOPOrderReturnLine sopOrderReturnLine, SalesOrderDTO salesOrderDTO)
        {
            foreach (SalesOrderItemDTO lineItemDTO in salesOrderDTO.SalesOrderItemList.Where(item => item.LineNumber.HasValue))
            {
                if (lineItemDTO.LineNumber.Value > totalLinesInSage)
                {
                    AddMessage("InvalidLineNumber");
                    return false;
                }

                if (lineItemDTO.LineNumber.Value == currentIndex)
                {
                    switch (lineItemDTO.LineType)
                    {
                        case LineType.AdditionalCharge:
                            if (sopOrderReturnLine.LineType != LineTypeEnum.EnumLineTypeCharge)
                            {
                                AddMessage($"Expected line type at {currentIndex} should be 'Additional Charge'");
                                return false;
                            }

                            break;

                        case LineType.Comment:
                            if (sopOrderReturnLine.LineType != LineTypeEnum.EnumLineTypeComment)
                            {
                                AddMessage($"Expected line type at {currentIndex} should be 'Comment'");
                                return false;
                            }

                            break;

                        case LineType.FreeText:
                            if (sopOrderReturnLine.LineType != LineTypeEnum.EnumLineTypeFreeText)
                            {
                                AddMessage($"Expected line type at {currentIndex} should be 'Free Text'");
                                return false;
                            }

                            break;

                        case LineType.Standard:
                            if (sopOrderReturnLine.LineType != LineTypeEnum.EnumLineTypeStandard)
                            {
                                AddMessage($"Expected line type at {currentIndex} should be 'Standard'");
                                return false;
                            }

                            break;
                    }

                    // PriceAndDiscountHaveManualValuesException is registered as allowable for
                    // this line, and IsDirty stops InternalValidate from adding the line again as
                    // new.
                    AllowableWarnings.Add(sopOrderReturnLine, typeof(PriceAndDiscountHaveManualValuesException));
                    lineItemDTO.SageObject = sopOrderReturnLine;
                    lineItemDTO.IsDirty = true;
                    return true;
                }
            }

            // No DTO line claims this row. DeleteNonExistingLine is nullable, and both null and
            // true still prompt, so the prompt repeats for each unmatched row until it becomes
            // false or Delete All sets DeleteAllMissingLines.
            if (salesOrderDTO.DeleteNonExistingLine != false && salesOrderDTO.SalesOrderBaseDTO.DeleteAllMissingLines == false)
            {
                var warningChoices = DefaultOptionsWithIgnoreAll("Ignore All", "Delete");
                warningChoices.Insert(1, new WarningOption { Id = "DeleteAll", OverrideText = "Delete All" });
                if (IgnoreWarning(salesOrderDTO, "OrderMissingLines", new[] { salesOrderDTO.DocumentNo }, warningChoices))
                {
                    if (!salesOrderDTO.SalesOrderBaseDTO.IgnoreAllWarnings)
                    {
                        salesOrderDTO.DeleteNonExistingLine = true;
                    }
                }
                else
                {
                    return false;
                }
            }

            // Once IgnoreAllWarnings is set, DeleteNonExistingLine becomes false, which skips the
            // prompt for later rows and keeps this row unless DeleteAllMissingLines is set.
            if (salesOrderDTO.SalesOrderBaseDTO.IgnoreAllWarnings)
            {
                salesOrderDTO.DeleteNonExistingLine = false;
            }

            if (salesOrderDTO.DeleteNonExistingLine == true || salesOrderDTO.SalesOrderBaseDTO.DeleteAllMissingLines)
            {
                // The Sage row is queued for removal as a deleted DTO line carrying its row
                // number; IsDeleted keeps it out of the new-line pass.
                SalesOrderItemDTO deletedDTO = new SalesOrderItemDTO
                {
                    SageObject = sopOrderReturnLine,
                    LineNumber = currentIndex,
                    IsDeleted = true,
                };

                salesOrderDTO.SalesOrderItemList.Add(deletedDTO);
            }

            return true;
        }

        /// <summary>
        /// Picking Delete All is recorded on the shared header DTO, so every later unmatched row is
        /// deleted without another prompt.
        /// </summary>
        protected override void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warning, SalesOrderDTO objectToValidate)
        {
            if (optionChosen.Id == "DeleteAll")
            {
                objectToValidate.SalesOrderBaseDTO.DeleteAllMissingLines = true;
            }
        }
    }
}
