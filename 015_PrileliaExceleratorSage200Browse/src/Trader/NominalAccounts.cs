using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.Trader
{
    /// <summary>
    /// Picks a trader's default nominal account: the reference goes into the current cell, and the
    /// cost centre, department and name into the trader's default nominal ranges.
    /// </summary>
    public class NominalAccounts<T> : NL.NominalAccounts where T : TraderDTO
    {
        public NominalAccounts(INLBrowseServices nlBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams)
            : base(nlBrowseServices, browseServiceBaseParams)
        {
        }

        protected override void CopyResults(int useIndex, NominalAccountBrowseDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Reference);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.DefaultNominalCode.CostCentre, resultSet.CostCentre.Code);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.DefaultNominalCode.Department, resultSet.Department.Code);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.DefaultNominalCode.Name, resultSet.Name);
        }
    }
}
