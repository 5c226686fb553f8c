/*
 * Binds the detail DTOs of a purchase order to Sage 200 POP order lines, so that later validators
 * work against real Sage lines. For a new order, every child DTO gets a fresh Sage line of its
 * type that carries the header's analysis codes. For an existing order, each Sage line is matched
 * by its 1-based position to a child's LineNumber. Sage lines with no matching child can become
 * deleted DTOs after a warning, and children left unmatched become new lines. The user's answer to
 * the missing-lines warning reaches DeleteNonExistingLine through OnWarningIgnored, and later Sage
 * lines of the same order read that decision.
 */
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Common.Extensions;
using Sage.Accounting.Exceptions;
using Sage.Accounting.POP;
using Sage.Accounting.Stock;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.Validation.POP.Detail
{
    /// <summary>
    /// Warning-capable validator over a whole purchase order; concrete subclasses decide which
    /// detail DTO class represents a deleted line.
    /// </summary>
    public abstract class DetailLineMappingValidator : Sage200.Server.Validation.DTOWarningValidator<PurchaseOrderDTOBase>
    {
        /// <summary>
        /// Checked non-null by the constructor and exposed to subclasses.
        /// </summary>
        protected IPurchaseOrderSDAO PurchaseOrderSDAO;
        protected IStockSDAO StockSDAO;

        protected DetailLineMappingValidator(IValidatorServiceAggregate validatorServiceAggregate, IPurchaseOrderSDAO purchaseOrderSDAO, IStockSDAO stockSDAO)
            : base(validatorServiceAggregate)
        {
            Ensure.IsNotNull("purchaseOrderSDAO", purchaseOrderSDAO);
            Ensure.IsNotNull("stockSDAO", stockSDAO);
            StockSDAO = stockSDAO;
            PurchaseOrderSDAO = purchaseOrderSDAO;


        }

        /// <summary>
        /// Returns false only on the existing-order path, when some Sage line failed to map; the
        /// new-order path always returns true because nothing there reports a failure.
        /// </summary>
        protected override bool InternalValidate(PurchaseOrderDTOBase objectToValidate)
        {
            // SageObject must already hold this DTO's Sage order; the cast throws if it holds
            // another type.
            POPOrderReturn popOrder = (POPOrderReturn)objectToValidate.SageObject;
            bool valid = true;
            // A new order has no Sage lines to match, so LineNumber values are not consulted and
            // every child becomes a new line.
            if (popOrder.IsNewOrder)
            {
                for (int i = 0; i < objectToValidate.Children.Count; i++)
                {
                    PurchaseOrderDetailDTO item = (PurchaseOrderDetailDTO)objectToValidate.Children[i];
                    item.SageObject = CreatePOPLine(item, popOrder);
                    SetupAnalysisCodes(popOrder, (POPOrderReturnLine)item.SageObject);
                    item.IsNew = true;
                }
                return true;
            }


            // Captured before mapping so the LineNumber range check uses the Sage line count; with
            // 3 lines, a child numbered 4 is rejected.
            int existingLines = popOrder.Lines.Count;

            // Header-only updates leave every line untouched and report success.
            if (!objectToValidate.IsHeaderOnly)
            {
                // i counts from 1 because LineNumber values are positions starting at 1, while
                // Lines is indexed from 0, hence i - 1; mapping continues after a failure so every
                // line's problems are reported.
                for (int i = 1; i <= popOrder.Lines.Count; i++)
                {
                    var line = popOrder.Lines[i - 1];
                    if (!MapSageLineWithDTO(i, existingLines, line, objectToValidate))
                        valid = false;
                }

                // Must run after mapping: matched children now have IsDirty set and missing-line
                // DTOs added during mapping have IsDeleted set, so only children without a Sage
                // counterpart get a new line here.
                foreach (PurchaseOrderDetailDTO dto in objectToValidate.Children)
                {
                    if (!dto.IsDeleted && !dto.IsDirty)
                    {
                        dto.SageObject = CreatePOPLine(dto, popOrder);
                        // New lines on an existing order also start with the header's analysis codes.
                        if (dto.SageObject != null) SetupAnalysisCodes(popOrder, (POPOrderReturnLine)dto.SageObject);
                        dto.IsNew = true;
                    }
                }
               
            }

            return valid;
        }

        /// <summary>
        /// Copies each header analysis code, AnalysisCode1 to AnalysisCode20, onto the line by
        /// property name, overwriting whatever the line held.
        /// </summary>
        protected void SetupAnalysisCodes(POPOrderReturn popOrder, POPOrderReturnLine line)
        {
            for (short i = 1; i <= 20; i++)
            {

                string headerValue = popOrder.GetAnalysisValueByPropertyName($"AnalysisCode{i}");
                string lineValue = line.GetAnalysisValueByPropertyName($"AnalysisCode{i}");

                //Set the value even if it is null or empty
                line.SetAnalysisFieldValueByPropertyName($"AnalysisCode{i}", headerValue);


            }
        }

        /// <summary>
        /// Creates an unsaved Sage line of the DTO's line type and points it at the order; any
        /// other LineType yields null, which the existing-order path checks before copying analysis
        /// codes.
        /// </summary>
        private POPOrderReturnLine CreatePOPLine(PurchaseOrderDetailDTO purchaseOrderDetailDTO, POPOrderReturn popOrder)
        {
            switch (purchaseOrderDetailDTO.LineType)
            {
                case LineType.Standard:
                    var popStandardItemLine = new POPStandardItemLine();
                    popStandardItemLine.POPOrderReturn = popOrder;
                    return popStandardItemLine;
                case LineType.AdditionalCharge:
                    var popAdditionalCharger = new POPAdditionalChargeLine();
                    popAdditionalCharger.POPOrderReturn = popOrder;
                    return popAdditionalCharger;
                case LineType.FreeText:
                    var popFreeText = new POPFreeTextLine();
                    popFreeText.POPOrderReturn = popOrder;
                    return popFreeText;
                case LineType.Comment:
                    var popComment = new POPCommentLine();
                    popComment.POPOrderReturn = popOrder;
                    return popComment;
            }
            return null;
        }


        /// <summary>
        /// Maps the Sage line at 1-based position currentIndex to the child whose LineNumber equals
        /// it; when none does, the line counts as missing and may be recorded as a deleted DTO.
        /// Returns false on a bad line number, a line-type clash, a declined warning or a line that
        /// cannot be deleted.
        /// </summary>
        private bool MapSageLineWithDTO(int currentIndex, int totalLinesInSage, POPOrderReturnLine popOrderReturnLine, PurchaseOrderDTOBase purchaseOrderDTO)
        {
            foreach (PurchaseOrderDetailDTO item in purchaseOrderDTO.Children)
            {

                // Checked per child while scanning, so an out-of-range LineNumber fails the call
                // only if that child comes before the matching one; with 3 Sage lines and a child
                // numbered 5 listed first, every call fails.
                if (item.LineNumber != null && item.LineNumber > totalLinesInSage)
                {
                    AddMessage("InvalidLineNumber");
                    return false;
                }


                if (item.LineNumber != null && item.LineNumber == currentIndex)
                {
                    // Marked as existing before the type check, so it stays false even if the type
                    // then clashes.
                    item.IsNew = false;


                    // A DTO cannot change a line's type: the Sage line must already have the type
                    // the DTO states, otherwise a message names the position and expected type.
                    switch (item.LineType)
                    {
                        case LineType.AdditionalCharge:
                            if (popOrderReturnLine.LineType != Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeCharge)
                            {
                                string message = string.Format("Expected line type at {0} should be '{1}'", currentIndex, "Additional Charge");
                                AddMessage(message);
                                return false;
                            }
                            break;
                        case LineType.Comment:
                            if (popOrderReturnLine.LineType != Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeComment)
                            {
                                string message = string.Format("Expected line type at {0} should be '{1}'", currentIndex, "Comment");
                                AddMessage(message);
                                return false;
                            }
                            break;
                        case LineType.FreeText:
                            if (popOrderReturnLine.LineType != Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeFreeText)
                            {
                                string message = string.Format("Expected line type at {0} should be '{1}'", currentIndex, "Free Text");
                                AddMessage(message);
                                return false;
                            }
                            break;
                        case LineType.Standard:
                            if (popOrderReturnLine.LineType != Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard)
                            {
                                string message = string.Format("Expected line type at {0} should be '{1}'", currentIndex, "Standard");
                                AddMessage(message);
                                return false;
                            }
                            break;
                    }

                    // Lists PriceAndDiscountHaveManualValuesException as an allowable warning for
                    // this existing line in the Sage application.
                    Sage.Accounting.Application.AllowableWarnings.Add(popOrderReturnLine, typeof(PriceAndDiscountHaveManualValuesException));
                    item.SageObject = popOrderReturnLine;
                    // IsDirty tells InternalValidate's second pass that this child is already
                    // bound to a Sage line.
                    item.IsDirty = true;

                    return true;
                }

            }

            //Delete Current line
            if (purchaseOrderDTO.DeleteNonExistingLine == null || purchaseOrderDTO.DeleteNonExistingLine.Value)
            {
                // Reached when DeleteNonExistingLine is unset or true. Unless the sheet-wide
                // DeleteAllMissingLines flag is set, the user is warned with order-level and
                // sheet-level choices, and declining stops this line's mapping.
                if (!purchaseOrderDTO.Parent.DeleteAllMissingLines)
                {
                    var warningOptions = new List<WarningOption>
                                  {
                                      new WarningOption("Delete", "Delete all missing lines from this order"),
                                      new WarningOption("DeleteAll", "Delete all missing lines from all orders on the sheet"),
                                      new WarningOption("DontDelete", "Don't delete all missing lines from this order"),
                                      new WarningOption("DontDeleteAll", "Don't delete all missing lines from all orders on the sheet")
                                  };

                    if (IgnoreWarning(purchaseOrderDTO, "OrderMissingLines", new[] { purchaseOrderDTO.DocumentNo }, warningOptions, 0, false))
                    {
                        purchaseOrderDTO.DeleteNonExistingLine = true;
                    }
                    else
                    {
                        return false;
                    }
                }

            }
            // When the sheet asks to delete all missing lines but this order has no decision yet,
            // a two-option warning is raised; it may be applied to all orders only if the parent
            // holds more than one.
            if (purchaseOrderDTO.Parent.DeleteAllMissingLines && purchaseOrderDTO.DeleteNonExistingLine == null)
            {
                var warningOptions = new List<WarningOption>
                                    {
                                        new WarningOption("Delete", "Delete all missing lines from this order"),
                                        new WarningOption("DontDelete", "Don't delete all missing lines from this order"),
                                    };
                var warningMessage = CreateWarningMessageDTO(purchaseOrderDTO, "OrderMissingLines", new[] { purchaseOrderDTO.DocumentNo }, warningOptions, 0, false);
                warningMessage.AllowApplyToAll = purchaseOrderDTO.Parent.Children.Count > 1;


                if (!IgnoreWarning(purchaseOrderDTO, warningMessage))
                {
                    return false;
                }
            }

            // True removes the Sage line by recording a deleted DTO for it; false keeps the line
            // and the call still succeeds.
            if (purchaseOrderDTO.DeleteNonExistingLine.Value)
            {
                // A line with any receipt or return activity cannot be removed, and the message
                // names its description and position.
                if (!CanDeleteLine(popOrderReturnLine))
                {
                    string message = $"Unable to Remove Purchase Order Line -{popOrderReturnLine.ItemDescription} at index {currentIndex.ToString()}";
                    AddMessage("DoNotDeleteLine", message);
                    return false;
                }

                // GetDetailDto supplies the concrete DTO, which is bound to the Sage line and
                // given that line's position and type.
                PurchaseOrderDetailDTO dto = GetDetailDto();
                dto.SageObject = popOrderReturnLine;
                dto.LineNumber = currentIndex;
                switch (popOrderReturnLine.LineType)
                {
                    case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeCharge:
                        dto.LineType = LineType.AdditionalCharge;
                        ((OrderAdditionalChargeDTO)dto).Code = popOrderReturnLine.ItemCode;
                        break;
                    case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeComment:
                        dto.LineType = LineType.Comment;
                        ((OrderStandardItemDTO)dto).Warehouse = popOrderReturnLine.ItemDescription;
                        break;
                    case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeFreeText:
                        dto.LineType = LineType.FreeText;
                        ((OrderStandardItemDTO)dto).Warehouse = popOrderReturnLine.ItemDescription;
                        ((OrderStandardItemDTO)dto).Warehouse = popOrderReturnLine.LineQuantity.ToString();
                        break;
                    case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard:
                        dto.LineType = LineType.Standard;
                        ((OrderAdditionalChargeDTO)dto).Code = popOrderReturnLine.ItemCode;
                        ((OrderStandardItemDTO)dto).Warehouse = ((POPStandardItemLine)popOrderReturnLine).WarehouseItem.Warehouse.Name;
                        break;
                }

                // Flagged deleted so InternalValidate's second pass does not create a new line for
                // it.
                dto.IsDeleted = true;
                purchaseOrderDTO.Children.AddChild(dto);
            }
            return true;
        }

        /// <summary>
        /// Supplied by subclasses: a new, empty detail DTO of the concrete type used to represent a
        /// deleted line.
        /// </summary>
        protected abstract PurchaseOrderDetailDTO GetDetailDto();

        /// <summary>
        /// Records the user's per-order choice from the missing-lines warning; the sheet-wide
        /// options, and a null Id mapped to empty, match no case and leave DeleteNonExistingLine
        /// unchanged.
        /// </summary>
        protected override void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warningMessageDTO, PurchaseOrderDTOBase objectToValidate)
        {
            switch (optionChosen.Id ?? "")
            {
                case "Delete":
                    {
                        objectToValidate.DeleteNonExistingLine = true;
                        break;
                    }
                case "DontDelete":
                    {
                        objectToValidate.DeleteNonExistingLine = false;
                        break;
                    }
            }
        }

        private bool CanDeleteLine(POPOrderReturnLine oLine)
        {
            // Only a line with status NotReceived may be deleted; every other receipt or return
            // status blocks it.
            if (oLine.ReceiptReturnStatus != Sage.Accounting.OrderProcessing.TradeLineStatusEnum.NotReceived)
                return false;

            return true;
        }
    }
}
