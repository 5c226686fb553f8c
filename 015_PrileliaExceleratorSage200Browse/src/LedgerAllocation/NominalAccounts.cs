/*
 * Fills one bank-charges line of a trader-allocation sheet from a nominal account picked in the
 * browse. GetData lists nominal accounts from the NL browse services. CopyResults writes the
 * account reference into the current range. It then finds the CostCentre, Department and Name
 * ranges of the same line by building their metadata names from T's type name and the line number.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.Excelerator.Sage200.Browses.NL;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Browse;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace Prilelia.Excelerator.Sage200.Browses.LedgerAllocation
{
    public class NominalAccounts<T> : NominalAccounts where T : TraderAllocationDTO
    {
        /// <summary>
        /// In these templates, {0} is typeof(T).Name and {1} is the digit run taken from the
        /// current range's full property name.
        /// </summary>
        private const string CostCentreRangeName = "{0}.BankCharges_{1}.CostCentre";
        private const string DepartmentRangeName = "{0}.BankCharges_{1}.Department";
        private const string NameRangeName = "{0}.BankCharges_{1}.Name";

        public NominalAccounts(INLBrowseServices nlBrowseServices,
            IBrowseServiceBaseParams browseServiceBaseParams)
            : base(nlBrowseServices, browseServiceBaseParams) { }

        protected override void CopyResults(int useIndex, NominalAccountBrowseDTO resultSet)
        {
            var referenceRange = CurrentRange.PropertyName.FullName();
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Reference);
            // This takes the first run of digits in the full name, so "X.BankCharges_3.Reference"
            // yields "3"; a name with no digits yields an empty string.
            var lineNumber = Regex.Match(referenceRange, @"\d+").Value;
            SpreadsheetIOAPI.PutValue(useIndex, ExcelMetaData().GetItem(string.Format(CostCentreRangeName, typeof(T).Name, lineNumber)), resultSet.CostCentre.Code);
            SpreadsheetIOAPI.PutValue(useIndex, ExcelMetaData().GetItem(string.Format(DepartmentRangeName, typeof(T).Name, lineNumber)), resultSet.Department.Code);
            SpreadsheetIOAPI.PutValue(useIndex, ExcelMetaData().GetItem(string.Format(NameRangeName, typeof(T).Name, lineNumber)), resultSet.Name);
        }

        protected override IList<NominalAccountBrowseDTO> GetData()
        {
            return NLBrowseServices.GetNominalAccounts();
        }
    }
}
