/*
 * Writes a nominal account chosen in a browse into the spreadsheet for trader allocation rows of
 * type T. The account reference goes into the current range, and its cost centre, department and
 * name go into sibling ranges looked up by name. Those names are built from T's type name and the
 * row number taken from the current range's full property name.
 */
namespace Prilelia.Excelerator.Sage200.Browses.LedgerAllocation
{
    using System.Collections.Generic;
    using System.Text.RegularExpressions;
    using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
    using Prilelia.Sage200.Finance.Types.Browse;
    using Prilelia.Sage200.Finance.Server.Types;
    using Prilelia.Excelerator.Sage200.Types.Browse;

    public class NominalAccounts<T> : Prilelia.Excelerator.Sage200.Browses.NL.NominalAccounts where T : TraderAllocationDTO
    {
        /// <summary>
        /// {0} takes typeof(T).Name and {1} the row digits, so type X with row 2 gives
        /// "X.BankCharges_2.CostCentre".
        /// </summary>
        private const string CostCentreRangeName = "{0}.BankCharges_{1}.CostCentre";
        private const string DepartmentRangeName = "{0}.BankCharges_{1}.Department";
        private const string NameRangeName = "{0}.BankCharges_{1}.Name";


        public NominalAccounts(INLBrowseServices nlBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams) : base(nlBrowseServices, browseServiceBaseParams)
        {
        }

        protected override void CopyResults(int useIndex, NominalAccountBrowseDTO resultSet)
        {
            string rangeCopy = CurrentRange.PropertyName.FullName();

            SpreadsheetIOAPI.PutValue(useIndex, this.CurrentRange, resultSet.Reference);

            // Only the first run of digits is used, so a name like "Rows3.Item12" yields "3"; with
            // no digits the value is empty.
            string index = Regex.Match(rangeCopy, "\\d+").Value;

            SpreadsheetIOAPI.PutValue(useIndex, this.ExcelMetaData().GetItem(string.Format(CostCentreRangeName, typeof(T).Name, index)), resultSet.CostCentre.Code);

            SpreadsheetIOAPI.PutValue(useIndex, this.ExcelMetaData().GetItem(string.Format(DepartmentRangeName, typeof(T).Name, index)), resultSet.Department.Code);

            SpreadsheetIOAPI.PutValue(useIndex, this.ExcelMetaData().GetItem(string.Format(NameRangeName, typeof(T).Name, index)), resultSet.Name);

        }

        /// <summary>
        /// Every nominal account from the service is offered, with no filtering here.
        /// </summary>
        protected override IList<NominalAccountBrowseDTO> GetData()
        {
            return this.NLBrowseServices.GetNominalAccounts();
        }
    }
}
