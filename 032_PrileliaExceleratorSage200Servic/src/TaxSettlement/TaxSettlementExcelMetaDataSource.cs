/*
 * Describes the spreadsheet layout for tax settlement credit notes, with an account header block
 * and a detail block of allocation lines. GetMetaData builds the layout through
 * AllocationGetMetaData, which sets the two display groups and then adds the header, detail and
 * company ranges in that order. GetMetaData then relabels the account range. The protected virtual
 * group keys and Add methods let a subclass rename groups or change the ranges it registers.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;

namespace Prilelia.Excelerator.Sage200.Services.TaxSettlement
{
    public class TaxSettlementExcelMetaDataSource : MetaDataSourceBase
    {
        /// <summary>
        /// These keys are used both to create the display groups and to assign ranges to them, so
        /// overriding one changes both together and they stay matched.
        /// </summary>
        protected virtual string CreditDetails { get; set; } = "CreditDetails";
        protected virtual string LedgerAllocationHeader { get; set; } = "AllocationHeader";
        protected virtual string LedgerAllocationCreditDetail { get; set; } = "AllocationDetail";

        /// <summary>
        /// Fixed header and detail markers passed to most of the Add calls below.
        /// </summary>
        private HeadDetailInd _header = HeadDetailInd.Header;
        private HeadDetailInd _headerDetail = HeadDetailInd.Detail;

        public TaxSettlementExcelMetaDataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        public override ExcelBasicMetaData GetMetaData()
        {
            var result = AllocationGetMetaData();

            var meta = result.MetaDataFields;
            // Looks up the account range added by AddHeaderRanges and replaces its Customers
            // description with Customer. It also sets the range heading, so the final label is
            // Customer.
            var customer = meta.Item<TaxSettlementAccountDTO>(x => x.Account);
            customer.RangeHeading = "Customer";
            customer.Description = "Customer";

            return result;
        }

        protected ExcelBasicMetaData AllocationGetMetaData()
        {
            var result = new ExcelBasicMetaData();
            var groups = result.GroupHeadingsList;

            // The group list is cleared first, so it starts with just the account and allocation
            // groups added here.
            groups.Clear();
            groups.Add(new ExcelDisplayGroup(LedgerAllocationHeader, "Account Details"));
            groups.Add(new ExcelDisplayGroup(LedgerAllocationCreditDetail, "Allocation Details"));

            AddHeaderRanges(result);
            AddDetailRanges(result);
            AddCompanyRange(result);
            // The detail Reference is the key range, given as its full property-path string.
            result.KeyRange = ExUtils.GetFullPropertyName<TaxSettlementDetailDTO>(x => x.Reference);
            result.HasDownloadOnlyRanges = false;

            return result;
        }

        protected virtual void AddCompanyRange(ExcelBasicMetaData metaData)
        {
            var meta = metaData.MetaDataFields;
            // Company is registered with Ignore and an empty description, which ties it to neither
            // the header block nor the detail block.
            meta.Add<TaxSettlementCreditNoteBaseDTO>(x => x.Company, HeadDetailInd.Ignore, string.Empty);
        }

        protected virtual void AddHeaderRanges(ExcelBasicMetaData metaData)
        {
            var meta = metaData.MetaDataFields;
            // The account range is flagged PromptForKey, may act as a header and has a blank
            // range; GetMetaData later overwrites its Customers label.
            var field = meta.Add<TaxSettlementAccountDTO>(x => x.Account, HeadDetailInd.Header, LedgerAllocationHeader, "Customers");
            field.SpecialProperties = ExcelSpecialProperties.PromptForKey;
            field.CanBeHeader = true;
            field.BlankRangeExists = true;

            meta.Add<TaxSettlementAccountDTO>(x => x.ShortName, _header, LedgerAllocationHeader, "Short Name").SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementAccountDTO>(x => x.Name, _header, LedgerAllocationHeader, "Name").SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;

            // Reference gets the same PromptForKey and blank-range flags as the account, but it is
            // not marked as a possible header.
            field = meta.Add<TaxSettlementAccountDTO>(x => x.Reference, _header, LedgerAllocationHeader);
            field.SpecialProperties = ExcelSpecialProperties.PromptForKey;
            field.BlankRangeExists = true;

            meta.Add<TaxSettlementAccountDTO>(x => x.SecondReference, _header, LedgerAllocationHeader);
            meta.Add<TaxSettlementAccountDTO>(x => x.TransactionDate, _header, LedgerAllocationHeader);
        }

        protected virtual void AddDetailRanges(ExcelBasicMetaData metaData)
        {
            var meta = metaData.MetaDataFields;

            // Reference, Outstanding and AllocateAmount are added without special flags; every
            // other detail column gets BlankIfKeyNothing.
            meta.Add<TaxSettlementDetailDTO>(x => x.Reference, _headerDetail, LedgerAllocationCreditDetail);
            meta.Add<TaxSettlementDetailDTO>(x => x.SecondReference, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementDetailDTO>(x => x.Value, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementDetailDTO>(x => x.TransactionDate, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementDetailDTO>(x => x.DueDate, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementDetailDTO>(x => x.Type, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementDetailDTO>(x => x.Outstanding, _headerDetail, LedgerAllocationCreditDetail);
            meta.Add<TaxSettlementDetailDTO>(x => x.Discount, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementDetailDTO>(x => x.DiscountDue, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementDetailDTO>(x => x.Query, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            meta.Add<TaxSettlementDetailDTO>(x => x.Status, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            // The two settlement columns are added only when the version function returns more
            // than 17. A result of 18 adds both, while 17 leaves both out.
            if (_versionFunc.Invoke() > 17)
                meta.Add<TaxSettlementDetailDTO>(x => x.IsSettledImmediately, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            if (_versionFunc.Invoke() > 17)
                meta.Add<TaxSettlementDetailDTO>(x => x.TaxDiscountAmount, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.BlankIfKeyNothing;
            // AllocateAmount is labelled Credit Amount and is the last detail column.
            meta.Add<TaxSettlementDetailDTO>(x => x.AllocateAmount, _headerDetail, LedgerAllocationCreditDetail, "Credit Amount");
        }
    }

}
