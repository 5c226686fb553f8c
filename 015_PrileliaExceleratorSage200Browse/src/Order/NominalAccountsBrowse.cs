using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    /// <summary>
    /// Nominal account picker for order lines: the account reference goes into the current cell,
    /// and the cost centre, department and name into the line's nominal ranges.
    /// </summary>
    public class NominalAccountsBrowse<TDetail> : NL.NominalAccounts where TDetail : OrderStandardItemDTO
    {
        public NominalAccountsBrowse(INLBrowseServices nlBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams)
            : base(nlBrowseServices, browseServiceBaseParams)
        {
        }

        protected override void CopyResults(int useIndex, NominalAccountBrowseDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Reference);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.NominalAccountDTO.CostCentre, resultSet.CostCentre.Code);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.NominalAccountDTO.Department, resultSet.Department.Code);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.NominalAccountDTO.Name, resultSet.Name);
        }
    }
}
