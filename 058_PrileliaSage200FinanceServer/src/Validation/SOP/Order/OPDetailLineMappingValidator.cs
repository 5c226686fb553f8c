/*
 * Links a sales order DTO's item lines to the lines of its Sage order, creating, matching or
 * marking Sage lines for deletion. For a new order, each child DTO gets a fresh Sage line of its
 * line type, carrying the header's analysis codes. For an existing order, DTO line numbers above
 * the current Sage line count must run consecutively. Each existing Sage line is then matched by
 * position to the DTO line with that number, and its line type is checked. Unmatched Sage lines
 * can trigger a delete prompt, whose answer OnWarningIgnored stores in DeleteNonExistingLine for
 * later lines to reuse; remaining unmatched DTO children become new Sage lines.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.Common.Extensions;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Financials;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PersistentObjects;
using Sage.Accounting.SOP;
using Sage.Accounting.SOP.Views;
using Sage.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using Collections = System.Collections;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{


    /// <summary>
    /// TDetail is the concrete item type; the sequence check reads line numbers through it, and
    /// missing-line deletion placeholders are created as new TDetail instances.
    /// </summary>
    public class OPDetailLineMappingValidator<TDetail> : DTOWarningValidator<SalesOrderDTOBase> where TDetail : SalesOrderItemDTO, new()
    {
     #region  Constructors 

        public OPDetailLineMappingValidator(Prilelia.Sage200.Server.Types.IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
        }

     #endregion

     #region  Methods 


        protected override bool InternalValidate(SalesOrderDTOBase objectToValidate)
        {
            // The DTO's SageObject must already be an SOPOrderReturn; any other type makes this
            // cast throw.
            SOPOrderReturn sopOrder = (SOPOrderReturn) objectToValidate.SageObject;
            bool validationResult = true;

            // Message parameters are reset on every call, so nothing carries over from a previous
            // validation.
            MessageParameters = new List<string>();

            // New orders skip the sequence and mapping checks entirely; Sage lines are created in
            // child order, whatever LineNumber values the DTO holds.
            if (sopOrder.IsNewOrder)
            {
                foreach (SalesOrderItemDTO salesOrderItemDTO in objectToValidate.Children)
                {
                    SOPOrderReturnLine sopLine = CreateSOPLine(salesOrderItemDTO, sopOrder);
                    salesOrderItemDTO.SageObject = sopLine;
                    SetupAnalysisCodes(sopOrder, sopLine);
                    salesOrderItemDTO.IsNew = true;
                    salesOrderItemDTO.IsSaved = true;
                }
                return true;
            }

            // Runs before any mapping, so an out-of-sequence order is rejected without touching
            // any DTO line.
            if (!CheckOrderLinesAreInSequence(sopOrder, objectToValidate))
            {
                AddMessage("LineNumbersNotInSequence");
                return false;
            }

            int totalLinesInSage = sopOrder.Lines.Count; //needs to be store since iteration may expand the collection, preventing use of For...

            if (!objectToValidate.IsHeaderOnly)
            {
                // Children without a line number can never match a Sage line during mapping, so
                // they end up in the new-line pass; the user must accept that through the warning
                // below.
                bool missingLineNumbers = false;
                foreach (SalesOrderItemDTO salesOrderItemDTO in objectToValidate.Children)
                {
                    if (!salesOrderItemDTO.LineNumber.HasValue)
                    {
                        missingLineNumbers = true;
                        break;
                    }
                }
                if (missingLineNumbers == true)
                {
                    // The order type description is lowercased into the message; if the warning is
                    // not ignored, validation fails here.
                    if (!IgnoreWarning(objectToValidate, "ExistingOrderWithoutLineNumbers", new string[] { objectToValidate.SalesOrderBaseDTO.OrderTypeDesc.ToLower() }))
                        return false;
                }

                // The index is 1-based because it is compared with DTO LineNumber values: the Sage
                // line at list position 0 is line number 1.
                for (int sageLineIndex = 1; sageLineIndex <= totalLinesInSage; sageLineIndex++)
                {
                    SOPOrderReturnLine sopOrderReturnLine = sopOrder.Lines[sageLineIndex - 1];
                    if (!MapSageLineWithDTO(sageLineIndex, totalLinesInSage, sopOrderReturnLine, objectToValidate))
                        return false;
                }

                //Process new Lines
                foreach (SalesOrderItemDTO salesOrderItemDTO in objectToValidate.Children.Cast<SalesOrderItemDTO>())
                {
                    // Children mapped to an existing Sage line have IsDirty set, and deletion
                    // placeholders added during mapping have IsDeleted set; whatever is left is a
                    // genuinely new line.
                    if (!salesOrderItemDTO.IsDeleted && !salesOrderItemDTO.IsDirty)
                    {
                        SOPOrderReturnLine sopLine = CreateSOPLine(salesOrderItemDTO, sopOrder);
                        salesOrderItemDTO.SageObject = sopLine;
                        // New lines on an existing order also start with the header's analysis codes.
                        if (sopLine != null) SetupAnalysisCodes(sopOrder, sopLine);
                        salesOrderItemDTO.IsNew = true;
                    }
                }
            }
            return validationResult;
        }


        /// <summary>
        /// Copies all twenty header analysis codes onto the line, overwriting whatever values the
        /// line already holds.
        /// </summary>
        protected void SetupAnalysisCodes(SOPOrderReturn sopOrder, SOPOrderReturnLine line)
        {
            string lineAnalysisValue;
            for (short analysisCodeNumber = 1; analysisCodeNumber <= 20; analysisCodeNumber++)
            {
                string orderAnalysisValue = (string)sopOrder.GetAnalysisValueByPropertyName("AnalysisCode" + analysisCodeNumber);
                lineAnalysisValue = (string)line.GetAnalysisValueByPropertyName("AnalysisCode" + analysisCodeNumber);
                line.SetAnalysisFieldValueByPropertyName("AnalysisCode" + analysisCodeNumber, orderAnalysisValue);
            }
        }

        /// <summary>
        /// Returns customer analysis code mappings filtered to those with DefaultFromCustomer set,
        /// already loaded by Find.
        /// </summary>
        private SOPCustAnalysisCodeMappingViews GetCustAnalysisCodes()
        {
            SOPCustAnalysisCodeMappingViews custAnalysisCodeMappingViews = new SOPCustAnalysisCodeMappingViews();
            custAnalysisCodeMappingViews.Query.Filters.Add(new Sage.ObjectStore.Filter("DefaultFromCustomer", true));
            custAnalysisCodeMappingViews.Find();
            return custAnalysisCodeMappingViews;
        }

        private bool CheckOrderLinesAreInSequence(SOPOrderReturn order, SalesOrderDTOBase dto)
        {
            // Children is cast to BusinessListBase<TDetail> through object, so it must really be
            // that list type. Only numbered lines take part, sorted in ascending order.
            IEnumerable<int> dtoLineNumbers = from l in (BusinessListBase<TDetail>)(object)dto.Children where l.LineNumber.HasValue orderby l.LineNumber.Value select l.LineNumber.Value;
            // Because the numbers are sorted, SkipWhile drops every number that points at an
            // existing Sage line. With 3 Sage lines and DTO numbers 1,2,4,5, the remainder is 4,5.
            var dtoLinesInSequence = dtoLineNumbers.SkipWhile(n => n <= order.Lines.Count);

            // Each adjacent pair in the remainder must differ by exactly one. For example, 4,5
            // passes but 4,6 fails, and a duplicate such as 4,4 also fails. An empty or
            // single-number remainder counts as in sequence, and the remainder need not start at
            // the Sage count plus one.
            if (dtoLinesInSequence.Count() > 0)
                return dtoLinesInSequence.Zip(dtoLinesInSequence.Skip(1), (a, b) => a + 1 == b).All(x => x);
            else
                return true;
        }

        /// <summary>
        /// Builds an unsaved Sage line of the class matching the DTO line type, bound to the order;
        /// any other line type returns null.
        /// </summary>
        private SOPOrderReturnLine CreateSOPLine(SalesOrderItemDTO salesOrderItemDTO, SOPOrderReturn sopOrder)
        {
            switch (salesOrderItemDTO.LineType)
            {
                case Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.AdditionalCharge:
                    return new SOPAdditionalChargeLine() { SOPOrderReturn = sopOrder };

                case Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.FreeText:
                    return new SOPFreeTextLine() { SOPOrderReturn = sopOrder };

                case Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.CommentLine:
                    return new SOPCommentLine() { SOPOrderReturn = sopOrder };

                case Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.StandardItem:
                    return new SOPStandardItemLine() { SOPOrderReturn = sopOrder };
            }
            return null;
        }

        /// <summary>
        /// Uses the first child whose LineNumber equals currentIndex. A type mismatch records a
        /// message naming the position and fails the whole validation.
        /// </summary>
        private bool MapSageLineWithDTO(int currentIndex, int totalLinesInSage, SOPOrderReturnLine sopOrderReturnLine, SalesOrderDTOBase salesOrderDTO)
        {
            foreach (SalesOrderItemDTO salesOrderItemDTO in salesOrderDTO.Children)
            {
                if (salesOrderItemDTO.LineNumber.HasValue && salesOrderItemDTO.LineNumber.Value == currentIndex)
                {
                    switch (salesOrderItemDTO.LineType)
                    {
                        case Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.AdditionalCharge:
                            if (sopOrderReturnLine.LineType != Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeCharge)
                            {
                                AddMessage("Generic", String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Additional Charge"));
                                return false;
                            }
                            break;
                        case Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.CommentLine:
                            if (sopOrderReturnLine.LineType != Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeComment)
                            {
                                AddMessage("Generic", String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Comment"));
                                return false;
                            }
                            break;
                        case Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.FreeText:
                            if (sopOrderReturnLine.LineType != Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeFreeText)
                            {
                                AddMessage("Generic", String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Free Text"));
                                return false;
                            }
                            break;
                        case Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.StandardItem:
                            if (sopOrderReturnLine.LineType != Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard)
                            {
                                AddMessage("Generic", String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Standard"));
                                return false;
                            }
                            break;
                    }

                    // Registers the manual price and discount exception as an allowable warning
                    // for this existing line.
                    Application.AllowableWarnings.Add(sopOrderReturnLine, typeof(PriceAndDiscountHaveManualValuesException));
                    salesOrderItemDTO.SageObject = sopOrderReturnLine;
                    // IsDirty marks the child as mapped, which keeps it out of the new-line pass
                    // in InternalValidate.
                    salesOrderItemDTO.IsDirty = true;
                    salesOrderItemDTO.IsSaved = true;
                    salesOrderItemDTO.IsNew = false;
                    return true;

                }
            }

            // Reached only when no child claims this Sage line. The prompt appears only while
            // DeleteNonExistingLine has no value, so after one answer every later missing line
            // reuses it.
            if (salesOrderDTO.SalesOrderBaseDTO.DeleteAllMissingLines & !salesOrderDTO.DeleteNonExistingLine.HasValue)
            {
                var options = new WarningOption[] { new WarningOption("Delete", "Delete all missing lines from this order"), new WarningOption("DontDelete", "Don't delete all missing lines from this order") }.ToList();
                var warning = CreateWarningMessageDTO(salesOrderDTO, "OrderMissingLines", new string[] { salesOrderDTO.DocumentNo, salesOrderDTO.SalesOrderBaseDTO.OrderTypeDesc.ToLower() }, options);
                // Apply-to-all is offered only when SalesOrderBaseDTO has more than one child.
                warning.AllowApplyToAll = salesOrderDTO.SalesOrderBaseDTO.Children.Count > 1;
                // Not ignoring the prompt fails mapping, and InternalValidate then returns false.
                if (!IgnoreWarning(salesOrderDTO, warning))
                    return false;
            }

            // When deletion was chosen, a placeholder child marked deleted and holding this Sage
            // line and position is added. Otherwise, such as when DeleteAllMissingLines is off or
            // the answer was DontDelete, the Sage line stays unmapped and mapping still succeeds.
            if (salesOrderDTO.DeleteNonExistingLine.GetValueOrDefault(false))
            {
                TDetail detail = new TDetail();
                detail.SageObject = sopOrderReturnLine;
                detail.LineNumber = currentIndex;
                detail.IsDeleted = true;
                detail.IsSaved = false;
                salesOrderDTO.Children.AddChild(detail);
            }
            return true;
        }

        /// <summary>
        /// Stores the user's choice from the missing-lines prompt. A null option or an unrecognised
        /// Id leaves DeleteNonExistingLine unchanged.
        /// </summary>
        protected override void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warningMessageDTO, SalesOrderDTOBase objectToValidate)
        {
            if (optionChosen == null)
                return;

            switch (optionChosen.Id ?? "")
            {
                case "Delete":
                    objectToValidate.DeleteNonExistingLine = true;
                    break;
                case "DontDelete":
                    objectToValidate.DeleteNonExistingLine = false;
                    break;
            }
        }

     #endregion
    }
}
