using Prilelia.Excelerator.Sage200.Browses.ProjectAccounting;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses.Ledger
{
    /// <summary>
    /// Project item picker for invoice lines: the items of the line's project code, of the kind
    /// pcType names ("NL" for nominal transactions, otherwise sales invoice items); the item and
    /// its nominal account go into the line's ranges.
    /// </summary>
    public class LedgerProjectItems<TDetail> : ProjectItems<TDetail> where TDetail : LedgerDetailDTO
    {
        public LedgerProjectItems(IBrowseServiceParams browseServiceParams, string pcType, string settingsFileName)
            : base(browseServiceParams, pcType, settingsFileName, x => x.ProjectAccountingDTO)
        {
        }
    }
}
