/*
 * Lets the user pick a nominal account for a stock row. It loads the nominal accounts from the NL
 * browse services and writes the chosen account's reference, cost centre, department and
 * description into that row's accrued receipts default nominal code fields.
 */
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses.NL;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Stock.Browses
{
    public class AccruedReceiptsNominalCode : NominalAccounts
    {
        public AccruedReceiptsNominalCode(INLBrowseServices nlBrowseServices,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(nlBrowseServices, browseExceleratorBaseParams)
        {
        }

        /// <summary>
        /// All four values go to the same row index. CostCentre.Code and Department.Code are read
        /// from the chosen account, so both must be present.
        /// </summary>
        protected override void CopyResults(int useIndex, NominalAccountBrowseDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<StockDto>(useIndex, _ => _.AccruedReceiptsDefaultNominalCode.AccountReference,
                resultSet.Reference);
            SpreadsheetIOAPI.PutValue<StockDto>(useIndex, _ => _.AccruedReceiptsDefaultNominalCode.CostCentre,
                resultSet.CostCentre.Code);
            SpreadsheetIOAPI.PutValue<StockDto>(useIndex, _ => _.AccruedReceiptsDefaultNominalCode.Department,
                resultSet.Department.Code);
            SpreadsheetIOAPI.PutValue<StockDto>(useIndex, _ => _.AccruedReceiptsDefaultNominalCode.Description,
                resultSet.Description);
        }

        protected override IList<NominalAccountBrowseDTO> GetData()
        {
            return NLBrowseServices.GetNominalAccounts();
        }

        protected override void ConfigureBrowse()
        {
            base.ConfigureBrowse();
            // This is set after the base call, so it is the value left in place once configuration
            // ends.
            this.IsMultiSelectionAllowed = false;
        }
    }
}
