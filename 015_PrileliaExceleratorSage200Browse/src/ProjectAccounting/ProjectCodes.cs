using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses.ProjectAccounting
{
    /// <summary>
    /// Project code picker for invoice lines: the code and title go into the line's project
    /// accounting ranges.
    /// </summary>
    public class ProjectCodes<TDetail> : ProjectCodesBrowseBase<TDetail> where TDetail : LedgerDetailDTO
    {
        public ProjectCodes(IBrowseServiceParams browseServiceParams, string settingsFileName)
            : base(browseServiceParams, settingsFileName, x => x.ProjectAccountingDTO)
        {
        }
    }
}
