/*
 * Validates a sales order line DTO by attaching project accounting analysis to the Sage order line
 * it wraps. InternalValidate reads the line type, casts the wrapped Sage object to the matching
 * line class and passes it to PopulateProjectAnalysis. That method builds a line coordinator,
 * resolves the project and then hands off to PopulateProjectAnalysisAfter2013. The handoff
 * resolves the revenue item through GetRevenueItem and, when cost of sales is posted, the cost
 * item. Each failure records one message against the DTO field at fault and returns false, which
 * stops the later checks.
 */
using System;
using System.Collections;
using System.Linq;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.ProjectCosting.Integration;
using Sage.Accounting.ProjectCosting.Views;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    /// <summary>
    /// OP version of PSGeneratedDocumentValidator, creating ProjectAnalysis records on OP lines
    /// Need to validation it for stock items and sales order line types
    /// </summary>
    public class OPProjectAnalysisValidator : DTOValidatorBase<SalesOrderItemDTO>
    {
        /// <summary>
        /// Looks up projects by code; the result is cast to PCProject before it is given to the
        /// coordinator.
        /// </summary>
        readonly IProjectCodeSDAO _projectCodeSDAO;
        /// <summary>
        /// Resolves a cost item from a project code and a cost item code.
        /// </summary>
        readonly IProjectItemSDAO _projectItemSDAO;

        public OPProjectAnalysisValidator(IProjectCodeSDAO projectCodeSDAO, IProjectItemSDAO projectItemSDAO)
        {
            // Both dependencies are required, so a null argument fails construction with
            // ArgumentNullException.
            _projectCodeSDAO = projectCodeSDAO ?? throw new ArgumentNullException(nameof(projectCodeSDAO));
            _projectItemSDAO = projectItemSDAO ?? throw new ArgumentNullException(nameof(projectItemSDAO));
        }

        protected override bool InternalValidate(SalesOrderItemDTO objectToValidate)
        {
            // Deleted or ignored lines pass without any Sage object being touched.
            if (objectToValidate.IsDeleted || objectToValidate.IsIgnored)
                return true;

            var isValid = true;

            // Set before the switch so that any message added later can use the project code and
            // project item as parameters.
            MessageParameters = new[]
                {
                    objectToValidate.ProjectAccountingDTO.ProjectCode,
                    objectToValidate.ProjectAccountingDTO.ProjectItem
                }.ToList();

            // The wrapped Sage object is cast to SOPOrderReturnLine to read its type. Line types
            // other than the three below leave isValid true and change nothing.
            switch (((SOPOrderReturnLine)objectToValidate.SageObject).LineType)
            {
                case LineTypeEnum.EnumLineTypeStandard:
                    var sopStandardItemLine = (SOPStandardItemLine)objectToValidate.SageObject;

                    isValid = PopulateProjectAnalysis(sopStandardItemLine, objectToValidate);

                    // Only standard item lines are confirmed, and only after their analysis
                    // succeeded; charge and free text lines are not confirmed here.
                    if (isValid)
                        sopStandardItemLine.Confirm();
                    break;

                case LineTypeEnum.EnumLineTypeCharge:
                    var sopAdditionalChargeLine = (SOPAdditionalChargeLine)objectToValidate.SageObject;

                    // Coordinator will calculate project & analysis codes
                    isValid = PopulateProjectAnalysis(sopAdditionalChargeLine, objectToValidate);
                    break;

                case LineTypeEnum.EnumLineTypeFreeText:
                    var sopFreeTextLine = (SOPFreeTextLine)objectToValidate.SageObject;

                    isValid = PopulateProjectAnalysis(sopFreeTextLine, objectToValidate);
                    break;
            }

            return isValid;
        }

        bool PopulateProjectAnalysis(SOPOrderReturnLine standardLine, SalesOrderItemDTO copyFrom)
        {
            // A blank supplier project code means the line carries no project analysis, so it
            // counts as valid.
            if (string.IsNullOrWhiteSpace(copyFrom.SupplierProjectAccountingDTO.ProjectCode))
                return true;

            // The coordinator wraps just this one line and receives the project, revenue and cost
            // items set below.
            var coordinator = SOPOrderReturnLineCoordinatorFactory.Factory.CreateNew(new ArrayList { standardLine });

            var projectItem = _projectCodeSDAO.GetProject(copyFrom.SupplierProjectAccountingDTO.ProjectCode);
            if (projectItem != null)
            {
                coordinator.Project = (PCProject)projectItem;
            }
            else
            {
                AddMessage("InvalidProjectCode", copyFrom.SupplierProjectAccountingDTO.ProjectCode, x => x.SupplierProjectAccountingDTO.ProjectCode);
                return false;
            }

            // The cost item is checked here, before the revenue item, so a cost-type line posting cost of
            // sales with no cost item reports only ProjectItemRequired and never reaches the
            // revenue lookup.
            if (coordinator.IsLineCostType && standardLine.SOPOrderReturn.StockLedger.Setting.PostCOSForSOP && string.IsNullOrWhiteSpace(copyFrom.SupplierProjectAccountingDTO.CostItem))
            {
                AddMessage("ProjectItemRequired", x => x.SupplierProjectAccountingDTO.CostItem);
                return false;
            }

            return PopulateProjectAnalysisAfter2013(coordinator, copyFrom, projectItem);
        }

        bool PopulateRevenuItem(SOPOrderReturnLineCoordinator coordinator, SalesOrderItemDTO copyFrom, PCProjectItem project)
        {
            return true;
        }
        bool PopulateProjectAnalysisAfter2013(SOPOrderReturnLineCoordinator coordinator, SalesOrderItemDTO copyFrom, PCProjectItem project)
        {
            // The revenue item is resolved against the project found earlier; the DTO's revenue
            // item code may be null or blank.
            coordinator.RevenueProjectCostItem = GetRevenueItem(project, copyFrom.SupplierProjectAccountingDTO.RevenueItem);

            if (coordinator.RevenueProjectCostItem == null || string.IsNullOrWhiteSpace(coordinator.RevenueProjectCostItem.Code))
            {
                AddMessage("InvalidRevenueCode", copyFrom.SupplierProjectAccountingDTO.RevenueItem, x => x.SupplierProjectAccountingDTO.RevenueItem);
                return false;
            }

            // This is the same condition as the early CostItem check in PopulateProjectAnalysis,
            // so CostItem is known to be non-blank here.
            if (coordinator.IsLineCostType && coordinator.OrderReturnLine.SOPOrderReturn.StockLedger.Setting.PostCOSForSOP)
            {
                // The cost item is looked up by the project code string, not by the project object
                // already resolved.
                var costProjectCode = _projectItemSDAO.GetProjectItem(copyFrom.SupplierProjectAccountingDTO.ProjectCode, copyFrom.SupplierProjectAccountingDTO.CostItem); //SPRING-389 - Integration no longer requires code
                if (costProjectCode != null)
                {
                    coordinator.CostProjectCostItem = costProjectCode;
                }
                else
                {
                    AddMessage("InvalidProjectItem", copyFrom.SupplierProjectAccountingDTO.CostItem, x => x.SupplierProjectAccountingDTO.CostItem);
                    return false;
                }
            }

            return true;
        }

        PCProjectCostItem GetRevenueItem(PCProjectItem projectItem, string revenueCode)
        {
            // Enumerates the project's revenue cost and group item views with the Auto integration
            // option.
            foreach (PCProjectCostAndGroupItemView revenueItem in new PCProjectCostAndGroupItemViews(projectItem, PCIntegrationOptionTypeEnum.Auto, CostRevenueTypeEnum.Revenue))
            {
                // Null codes compare as empty, so a null revenueCode matches an item whose code is
                // null or "". The item's type ID must also equal 2, and the & operator evaluates
                // that test even when the codes differ.
                if (((revenueItem.Code ?? "") == (revenueCode ?? "")) & revenueItem.PCProjectItemTypeID.ToInt16(null) == 2)
                    return revenueItem.ProjectItem;
            }

            // The first match in view order wins; no match returns null, which the caller reports
            // as InvalidRevenueCode.
            return null;
        }
    }
}
