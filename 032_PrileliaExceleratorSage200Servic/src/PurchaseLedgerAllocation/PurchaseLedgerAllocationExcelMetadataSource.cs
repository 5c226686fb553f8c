/*
 * Specialises the shared ledger allocation metadata for purchase ledger payments and allocations.
 * It supplies purchase-specific headings through overridden properties and renames the account
 * field to Supplier. On versions above 17 it also adds a VAT adjustment flag, shown as a
 * drop-down, to the credit detail group.
 */
using System;
using System.ComponentModel.DataAnnotations;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;

namespace Prilelia.Excelerator.Sage200.Services.PurchaseLedgerAllocation
{
    public class PurchaseLedgerAllocationExcelMetadataSource : LedgerAllocationExcelMetaDataSource<PurchaseBankAllocationDTO, PurchaseAllocationDTO, PurchaseAllocationDetailDTO>
    {
        public PurchaseLedgerAllocationExcelMetadataSource(
            IOptionsConfigurationService optionsConfigurationService,
            Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// Unlike CashItemHeading, this override has a setter, so the default heading can be
        /// replaced after construction.
        /// </summary>
        protected override string LedgerAllocationHeaderDescription { get; set; } = "Payments And Allocation Details";

        protected override string CashItemHeading => "Payment Details";

        public override ExcelBasicMetaData GetMetaData()
        {
            var metadata = AllocationGetMetaData();

            var fields = metadata.MetaDataFields;

            // Item finds the account field already added by AllocationGetMetaData and only changes
            // its description.
            var accountField = fields.Item<PurchaseAllocationDTO>(x => x.Account);
            accountField.Description = "Supplier";

            // A reported version of 18 or more adds the field; 17 and below leave it out.
            if (_versionFunc.Invoke() > 17)
            {
                fields.Add<PurchaseAllocationDetailDTO>(x => x.IsVATAdjustmentDocumentExpected, HeadDetailInd.Detail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DropDownList;
            }

            return metadata;
        }
    }
}
