/*
 * Lists a project's cost items for browsing, narrowed by an integration option and a cost flag,
 * and returns one Sage project cost item by project and item code.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.ProjectCosting;

namespace Prilelia.Sage200.Finance.Server.ProjectAccounting {
    public interface IProjectItemSDAO : ISageBaseDAO
    {
        List<ProjectItemForBrowse> GetProjectItems(string projectCode, PCIntegrationOptionTypeEnum optionType, bool isCost);
        PCProjectCostItem GetProjectItem(string projectCode, string projectItem);
    }
}
