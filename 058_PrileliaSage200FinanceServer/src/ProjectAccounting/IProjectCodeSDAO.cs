/*
 * Project accounting lookups list project codes for browsing, either unfiltered, by cost and
 * revenue flags, or for one sales order account, and return a single Sage project item by code.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.ProjectCosting;

namespace Prilelia.Sage200.Finance.Server.ProjectAccounting
{
    public interface IProjectCodeSDAO : ISageBaseDAO
    {
        List<ProjectCodeForBrowse> GetProjectCodes();
        List<ProjectCodeForBrowse> GetProjectCodes(bool allowCosts, bool allowRevenue);
        List<ProjectCodeForBrowse> GetProjectCodesForSOP(string accountCode);
        PCProjectItem GetProject(string projectCode);
    }
}
