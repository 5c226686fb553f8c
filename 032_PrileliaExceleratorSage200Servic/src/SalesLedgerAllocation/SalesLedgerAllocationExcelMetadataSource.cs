/*
 * Supplies metadata for sales ledger receipts and allocations using the shared ledger allocation
 * source. It sets sales wording for the overall heading and the cash item group. It then builds
 * the field list through AllocationGetMetaData and renames the Account field's heading and
 * description to "Customer".
 */
using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using System;

namespace Prilelia.Excelerator.Sage200.Services.SalesLedgerAllocation
{
    public class SalesLedgerAllocationExcelMetadataSource : LedgerAllocationExcelMetaDataSource<SalesBankAllocationDTO, SalesAllocationDTO, SalesAllocationDetailDTO>
    {
        /// <summary>
        /// Unlike CashItemHeading, this property has a setter, so its value can be replaced after
        /// construction.
        /// </summary>
        protected override string LedgerAllocationHeaderDescription { get; set; } = "Receipts And Allocation Details";

        public SalesLedgerAllocationExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService,
            Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        { }

        protected override string CashItemHeading { get; } = "Receipt Details";

        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = AllocationGetMetaData();
            var metLst = metaData.MetaDataFields;
            var accountMetaDataField = metLst.Item<SalesAllocationDTO>(x => x.Account);
            accountMetaDataField.RangeHeading = "Customer";
            accountMetaDataField.Description = "Customer";

            return metaData;
        }
    }
}
