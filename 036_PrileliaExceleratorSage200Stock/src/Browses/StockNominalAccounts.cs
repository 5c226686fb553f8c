/*
 * Fills a stock row's stock default nominal code from a nominal account browse, reusing the
 * inherited browse and swapping in the stock nominal fields as the write target.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Excelerator.Sage200.Browses.NL;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Stock.Browses
{
    public class StockNominalAccounts : NominalAccounts
    {
        public StockNominalAccounts(INLBrowseServices nlBrowseServices,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(nlBrowseServices,
            browseExceleratorBaseParams)
        {
        }

        /// <summary>
        /// Copies reference, cost centre code, department code and description of the selected
        /// account into the matching stock nominal fields of the StockDto row at useIndex.
        /// </summary>
        protected override void CopyResults(int useIndex, NominalAccountBrowseDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<StockDto>(useIndex, x => x.StockDefaultNominalCode.AccountReference,
                resultSet.Reference);
            SpreadsheetIOAPI.PutValue<StockDto>(useIndex, x => x.StockDefaultNominalCode.CostCentre,
                resultSet.CostCentre.Code);
            SpreadsheetIOAPI.PutValue<StockDto>(useIndex, x => x.StockDefaultNominalCode.Department,
                resultSet.Department.Code);
            SpreadsheetIOAPI.PutValue<StockDto>(useIndex, x => x.StockDefaultNominalCode.Description,
                resultSet.Description);
        }

        protected override void ConfigureBrowse()
        {
            // Calling the base first keeps its configuration, and setting the flag after it
            // ensures the browse allows only one selected account.
            base.ConfigureBrowse();
            IsMultiSelectionAllowed = false;
        }
    }

}
