/*
 * Supplies project codes for browsing from the project status view. GetProjects builds but does
 * not run a filtered query: project-type items only, archive status equal to the enum's default,
 * and a nested group of cost/revenue filters. The browse methods call Find on that query and map
 * each row to a ProjectCodeForBrowse. GetProjectCodesForSOP first adds a join that limits projects
 * to one customer's contracts, and GetProject fetches a single project by code through the
 * factory.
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
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SalesLedger.Views;
using Sage.Common.Data;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.ProjectAccounting
{
    public class ProjectCodeSDAO : SageDAOBase, IProjectCodeSDAO
    {
        public ProjectCodeSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        public List<ProjectCodeForBrowse> GetProjectCodes()
        {
            // Passing true for both flags takes the Or branch in GetProjects, so projects that
            // allow costs or revenue are listed.
            PCProjectStatusViews projectCodes = GetProjects(allowCosts: true, allowRevenue: true);
            projectCodes.Find();
            return projectCodes.Cast<PCProjectStatusView>().Select(projectCode =>
            {
                return new ProjectCodeForBrowse()
                {
                    Code = projectCode.Code,
                    Status = projectCode.StatusDescription,
                    Title = projectCode.Title,
                    Percentage = projectCode.PercentageComplete
                };
            }).ToList();
        }

        public List<ProjectCodeForBrowse> GetProjectCodes(bool allowCosts, bool allowRevenue)
        {
            PCProjectStatusViews projectCodes = GetProjects(allowCosts, allowRevenue);
            projectCodes.Find();
            return projectCodes.Cast<PCProjectStatusView>().Select(projectCode =>
            {
                return new ProjectCodeForBrowse()
                {
                    Code = projectCode.Code,
                    Status = projectCode.StatusDescription,
                    Title = projectCode.Title,
                    Percentage = projectCode.PercentageComplete
                };
            }).ToList();

        }

        /// <summary>
        /// The view is returned without Find so callers can add joins or more filters before
        /// running it.
        /// </summary>
        public PCProjectStatusViews GetProjects(bool allowCosts, bool allowRevenue)
        {
            PCProjectStatusViews projectCodes = new PCProjectStatusViews();

            projectCodes.Query.Filters.Add(new Filter("PCProjectItemTypeID", PCProjectItemTypeEnum.Project));
            // default(PCProjectArchiveStatusEnum) is the member whose underlying value is 0.
            projectCodes.Query.Filters.Add(new Filter("PCProjectArchiveStatusID", FilterOperator.Equal, default(PCProjectArchiveStatusEnum)));

            Filters costOrRevenueFilters;
            // Traced cases: (true, false) filters AllowCosts = true only; (false, true) filters
            // AllowRevenue = true only; any other pair reaches the Or group, so (true, true)
            // matches projects allowing either, and (false, false) matches projects where
            // AllowCosts or AllowRevenue is false.
            if (allowCosts && allowRevenue == false)
            {
                costOrRevenueFilters = new Filters() { new Filter("AllowCosts", allowCosts) };
                // With a single filter in the group the logical operator does not change the
                // result.
                costOrRevenueFilters.LogicalOperator = LogicalOperator.And;
            }
            else if (allowCosts == false && allowRevenue)
            {
                costOrRevenueFilters = new Filters() { new Filter("AllowRevenue", allowRevenue) };
                costOrRevenueFilters.LogicalOperator = LogicalOperator.And;
            }
            else
            {
                costOrRevenueFilters = new Filters() { new Filter("AllowCosts", allowCosts), new Filter("AllowRevenue", allowRevenue) };
                costOrRevenueFilters.LogicalOperator = LogicalOperator.Or;

            }
            // Added as one nested Filters object so its operator applies among its own filters
            // only.
            projectCodes.Query.Filters.Add(costOrRevenueFilters);

            return projectCodes;
        }


        public PCProjectItem GetProject(string projectCode)
        {
            // A null, empty or whitespace code returns null without calling the factory.
            if (string.IsNullOrWhiteSpace(projectCode))
            {
                return null;
            }

            return PCProjectFactory.Factory.Fetch(projectCode);
        }

        public List<ProjectCodeForBrowse> GetProjectCodesForSOP(string customerCode)
        {
            // Sales order processing lists only projects that allow revenue.
            PCProjectStatusViews projectCodes = GetProjects(allowCosts: false, allowRevenue: true);

            // A blank customer code, or a code the factory does not resolve to a customer, leaves
            // the query unjoined, so every revenue-allowing project is listed.
            if (!string.IsNullOrWhiteSpace(customerCode))
            {
                Customer customer = CustomerFactory.Factory.Fetch(customerCode);
                if (customer != null)
                {
                    // Joins each project item to its contract rows on PCProjectItemID and filters
                    // those rows to the customer's SLCustomerAccount, tying the listed projects to
                    // that customer's contracts.
                    Join contractJoin = new Join("PCProjectItem", "BLContract", "PCProjectItemID", "PCProjectItemID");
                    contractJoin.Filters.Add(new Filter("SLCustomerID", customer.SLCustomerAccount));
                    projectCodes.Joins.Add(contractJoin);
                }
            }

            projectCodes.Find();
            return projectCodes.Cast<PCProjectStatusView>().Select(projectCode =>
            {
                return new ProjectCodeForBrowse()
                {
                    Code = projectCode.Code,
                    Status = projectCode.StatusDescription,
                    Title = projectCode.Title,
                    Percentage = projectCode.PercentageComplete
                };
            }).ToList();
        }
    }
}
