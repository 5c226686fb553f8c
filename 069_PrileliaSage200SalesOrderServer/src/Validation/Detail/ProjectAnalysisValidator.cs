/*
 * Validates a sales order line's project analysis and applies it to standard, charge and free text
 * lines. For each such line it resolves the project, the revenue item and, for cost-type lines,
 * the cost item, all through a line coordinator. It stops with a message at the first code it
 * can't resolve. Lookups use the two DAO properties, which are assigned from outside. Lines with
 * no project code in SupplierProjectAccountingDTO pass without changes.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.ProjectCosting.Integration;
using Sage.Accounting.ProjectCosting.Views;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Detail
{
    public class ProjectAnalysisValidator : DTOValidatorBase<SalesOrderItemDTO>
    {
        private IProjectCodeSDAO _projectCodeSDAO;
        /// <summary>
        /// Set from outside; it is only called once a project code is present on the line.
        /// </summary>
        public IProjectCodeSDAO ProjectCodeSDAO
        {
            get => _projectCodeSDAO;
            set => _projectCodeSDAO = value;
        }

        private IProjectItemSDAO _projectItemSDAO;
        /// <summary>
        /// Set from outside; it is only called for cost-type lines.
        /// </summary>
        public IProjectItemSDAO ProjectItemSDAO
        {
            get => _projectItemSDAO;
            set => _projectItemSDAO = value;
        }

        protected override bool InternalValidate(SalesOrderItemDTO objectToValidate)
        {
            // Deleted and ignored lines are accepted without looking at any project data.
            if (objectToValidate.IsDeleted || objectToValidate.IsIgnored)
                return true;
            var isValid = true;

            // Message parameters come from ProjectAccountingDTO, while every lookup below reads
            // SupplierProjectAccountingDTO. This object is dereferenced before the line type is
            // checked, so it must be present for every active line.
            MessageParameters =
                new List<string>
                {
                    objectToValidate.ProjectAccountingDTO.ProjectCode,
                    objectToValidate.ProjectAccountingDTO.ProjectItem
                };


            // The line type is taken from the Sage object rather than the DTO. Any type not listed
            // below leaves isValid true.
            var lineType = objectToValidate.SageObject.LineType;
            switch (lineType)
            {
                case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard:
                    var standardProduct = (SOPStandardItemLine)objectToValidate.SageObject;
                    isValid = PopulateProjectAnalysis(standardProduct, objectToValidate);
                    if (isValid)
                    {
                        // Only standard lines are confirmed after successful analysis; charge and
                        // free text lines are left unconfirmed.
                        standardProduct.Confirm();
                    }

                    break;
                case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeCharge:
                    var additionalCharge = (SOPAdditionalChargeLine)objectToValidate.SageObject;
                    isValid = PopulateProjectAnalysis(additionalCharge, objectToValidate);
                    break;
                case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeFreeText:
                    var freeTextLine = (SOPFreeTextLine)objectToValidate.SageObject;
                    isValid = PopulateProjectAnalysis(freeTextLine, objectToValidate);
                    break;
            }

            return isValid;
        }
       

        /// <summary>
        /// The checks run in a fixed order. A blank project code is accepted unchanged. An unknown
        /// project gives InvalidProjectCode. A blank cost item gives ProjectItemRequired, even for
        /// lines that later turn out not to be cost-type. After that the revenue and cost items are
        /// checked.
        /// </summary>
        private bool PopulateProjectAnalysis(SOPOrderReturnLine standardLine,
            SalesOrderItemDTO copyFrom)
        {
            if (string.IsNullOrWhiteSpace(copyFrom.SupplierProjectAccountingDTO.ProjectCode))
            {
                return true;
            }
            // The coordinator wraps the Sage line, so values assigned to it are applied to that
            // line.
            var coordinator = SOPOrderReturnLineCoordinatorFactory.Factory.CreateNew(standardLine);

            var project = ProjectCodeSDAO.GetProject(copyFrom.SupplierProjectAccountingDTO.ProjectCode);
            if (project != null)
                coordinator.Project = (PCProject)project;
            else
            {
                AddMessage("InvalidProjectCode",copyFrom.SupplierProjectAccountingDTO.ProjectCode, x=>x.SupplierProjectAccountingDTO.ProjectCode);
                return false;
            }

            if (string.IsNullOrWhiteSpace(copyFrom.SupplierProjectAccountingDTO.CostItem))
            {
                AddMessage("ProjectItemRequired", x=>x.SupplierProjectAccountingDTO.CostItem);
                return false;
            }
                    
            // The resolved project is passed on as the project item whose revenue entries are
            // searched.
            return PopulateProjectAnalysisAfter2013(coordinator, copyFrom, project);
        }


        /// <summary>
        /// A revenue item is always required. A cost item is looked up only when the coordinator
        /// reports a cost-type line, and then by project code and cost item code together.
        /// </summary>
        private bool PopulateProjectAnalysisAfter2013(
            SOPOrderReturnLineCoordinator coordinator,
            SalesOrderItemDTO copyFrom, PCProjectItem project )
        {
            coordinator.RevenueProjectCostItem = GetRevenueItem(project, copyFrom.SupplierProjectAccountingDTO.RevenueItem);
            if (coordinator.RevenueProjectCostItem == null)
            {
                AddMessage("InvalidRevenueCode", copyFrom.SupplierProjectAccountingDTO.RevenueItem, x=>x.SupplierProjectAccountingDTO.RevenueItem);
                return false;
            }

            if (coordinator.IsLineCostType)
            {
                var projectItem = ProjectItemSDAO.GetProjectItem(copyFrom.SupplierProjectAccountingDTO.ProjectCode,
                    copyFrom.SupplierProjectAccountingDTO.CostItem);
                if (projectItem != null)
                    coordinator.CostProjectCostItem = projectItem;
                else
                {
                    AddMessage("InvalidProjectItem",copyFrom.SupplierProjectAccountingDTO.CostItem, x=>x.SupplierProjectAccountingDTO.CostItem);
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Scans the revenue entries of the project, limited to stock control and order processing
        /// integration. The first entry whose code matches and whose type is Item is returned;
        /// otherwise the result is null. A null code on either side compares as an empty string,
        /// and a group entry with the same code is skipped because its type is not Item.
        /// </summary>
        private PCProjectCostItem GetRevenueItem(PCProjectItem projectItem , string revenueCode)
        {
            var projectCosts = new PCProjectCostAndGroupItemViews(projectItem, PCIntegrationOptionTypeEnum.StockControl | PCIntegrationOptionTypeEnum.OrderProcessing, CostRevenueTypeEnum.Revenue);
            foreach (PCProjectCostAndGroupItemView revenue in projectCosts)
            {
                if (((revenue.Code ?? "") == (revenueCode ?? "")) && revenue.PCProjectItemTypeID.ToInt16(null) == (short)ProjectItemTypeEnum.Item)
                {
                    return revenue.ProjectItem;
                }
            }
            return null;
        }
    }
}
