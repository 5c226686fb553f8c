/*
 * Lists the items of a project for browsing and resolves one cost item by code. GetProjectItems
 * filters project items by code, walks the combined cost and group item view of the first match
 * for the given integration option, keeps rows whose item type ID is 2, and attaches a default
 * nominal account, cost centre and department from either the expense side or the revenue side.
 * GetProjectItem searches the cost-only item view of the project and fetches the full cost item by
 * the row's database key.
 */
using System.Linq;
using System.Collections.Generic;
using System.Data.SqlClient;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Financials;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.ProjectCosting.Views;
using Sage.Common.Data;
using Sage.ObjectStore;


namespace Prilelia.Sage200.Finance.Server.ProjectAccounting
{
    public class ProjectItemSDAO : SageDAOBase, IProjectItemSDAO
    {
        public ProjectItemSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        public List<ProjectItemForBrowse> GetProjectItems(string projectCode, PCIntegrationOptionTypeEnum optionType, bool isCost)
        {
            List<ProjectItemForBrowse> projectItems = new List<ProjectItemForBrowse>();
            PCProjectItems projects = PCProjectItemsFactory.Factory.CreateNew();
            projects.Query.Filters.Add(new Filter("Code", projectCode));
            // When no project has this code First is null and the empty list is returned.
            if (projects.First != null)
            {
                // CostRevenueTypeEnum.Both lets cost and revenue rows through; optionType is
                // passed on as the view's cost/revenue option type.
                foreach (PCProjectCostAndGroupItemView projectCostGroupItem in new PCProjectCostAndGroupItemViews(pcProject: projects.First, pcCostRevenueOptionType: optionType, costRevenueType: CostRevenueTypeEnum.Both))
                {
                    // Rows whose item type ID does not convert to 2 are skipped and add nothing to
                    // the list.
                    if (projectCostGroupItem.PCProjectItemTypeID.ToInt16(null) == 2)
                    {
                        ProjectItemForBrowse projectItem = new ProjectItemForBrowse()
                        {
                            Code = projectCostGroupItem.Code,
                            Title = projectCostGroupItem.Title,
                            Path = projectCostGroupItem.Description
                        };
                        // For costs the nominal comes from the underlying ProjectItem's default
                        // expense nominal code; for revenue the three fields are read directly
                        // from the view row.
                        if (isCost)
                        {
                            projectItem.NominalSpecficiation.AccountReference = projectCostGroupItem.ProjectItem.DefaultExpenseNominalCode.Reference;
                            projectItem.NominalSpecficiation.CostCentre = projectCostGroupItem.ProjectItem.DefaultExpenseNominalCode.CostCentre;
                            projectItem.NominalSpecficiation.Department = projectCostGroupItem.ProjectItem.DefaultExpenseNominalCode.Department;
                        }
                        else
                        {
                            projectItem.NominalSpecficiation.AccountReference = projectCostGroupItem.DefaultRevenueNominalAccountNumber;
                            projectItem.NominalSpecficiation.CostCentre = projectCostGroupItem.DefaultRevenueNominalCostCentre;
                            projectItem.NominalSpecficiation.Department = projectCostGroupItem.DefaultRevenueNominalDepartment;
                        }
                        projectItems.Add(projectItem);
                    }
                }
            }
            return projectItems;
        }

        public PCProjectCostItem GetProjectItem(string projectCode, string projectItem)
        {
            // The project is fetched by code, and the view is limited to cost items before the
            // item code filter is added.
            PCProjectCostItemViews projectCostItems = new PCProjectCostItemViews(PCProjectFactory.Factory.Fetch(projectCode), CostRevenueTypeEnum.CostOnly);
            projectCostItems.Query.Filters.Add(new Filter("Code", projectItem));
            projectCostItems.Find();

            if (projectCostItems.Count == 0)
            {
                return null;
            }
            else
            {
                // The view row is used only for its key; the returned PCProjectCostItem is fetched
                // afresh by that database key.
                return PCProjectCostItemFactory.Factory.Fetch(projectCostItems.First.PrimaryKey.GetDbKey());
            }
        }
    }
}
