/*
 * Cost centre browse for trader allocation sheets. Picking works as in the nominal cost centre
 * browse, but the chosen code goes to a bank charges cost centre range. That range is looked up by
 * name in the Excel metadata cache, using the allocation type and the number taken from the range
 * being edited.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using System.Text.RegularExpressions;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;

namespace Prilelia.Excelerator.Sage200.Browses.LedgerAllocation
{
    public class CostCentres<T> : Prilelia.Excelerator.Sage200.Browses.NL.CostCentres where T : TraderAllocationDTO
    {
        public CostCentres(INLBrowseServices nlBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams, string settingsFileName, IExcelMetaDataCache excelMetaDataCache) : base(nlBrowseServices, browseServiceBaseParams, settingsFileName)
        {
            _excelMetaDataCache = excelMetaDataCache;
        }

        private readonly IExcelMetaDataCache _excelMetaDataCache;
        /// <summary>
        /// {0} takes the name of T and {1} takes the digits read from the current range's property
        /// name.
        /// </summary>
        private const string BankChargesRangeName = "{0}.BankCharges_{1}.CostCentre";
        protected override void CopyResult(int useIndex, object resultSet)
        {
            // Regex.Match returns the first run of digits, so a full name of X.BankCharges_2.Bank
            // gives "2". If the name has no digits, the value is empty.
            var ss = System.Text.RegularExpressions.Regex.Match(CurrentRange.PropertyName.FullName(), @"\d+").Value;
            CodeAndNameDTO cn = resultSet as CodeAndNameDTO;
            // Only the picked row's Code is written, at useIndex, into the range the cache
            // resolves for the composed name.
            SpreadsheetIOAPI.PutValue(useIndex, _excelMetaDataCache.GetData().GetItem(String.Format(BankChargesRangeName, typeof(T).Name, ss)), cn.Code);

        }
    }
}
