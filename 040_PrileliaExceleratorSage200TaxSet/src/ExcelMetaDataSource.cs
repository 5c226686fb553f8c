/*
 * Builds the Excel metadata for a tax settlement credit note allocation workbook. The workbook has
 * an account header group and an allocation detail group. AllocationGetMetaData registers the two
 * display groups first, then the header, detail and company ranges, and sets the key range.
 * GetMetaData calls it and then renames the account heading. The group names live in virtual
 * properties that are passed to every field, so a subclass that renames a group or overrides a
 * range method changes both the group and its fields together.
 */
namespace Prilelia.Excelerator.Sage200.TaxSettlement
{
    using System;
    using Prilelia.Excelerator.Types.Interfaces;
    using Prilelia.Excelerator.Types.MetaData;
    using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;
    using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
    using Prilelia.Sage200.Server.Types;
    
    public class ExcelMetaDataSource : MetaDataSourceBase
    {
        /// <summary>
        /// Passed as the head/detail indicator to every header field.
        /// </summary>
        private HeadDetailInd _header = HeadDetailInd.Head;
        /// <summary>
        /// Passed as the head/detail indicator to every detail field.
        /// </summary>
        private HeadDetailInd _headerDetail = HeadDetailInd.Detail;

        protected virtual string CreditDetails { get; set; } = "CreditDetails";

        /// <summary>
        /// The same string names the first display group and is the group argument for each header
        /// field.
        /// </summary>
        protected virtual string LedgerAllocationHeader { get; set; } = "AllocationHeader";

        protected virtual string LedgerAllocationCreditDetail { get; set; } = "AllocationDetail";

        public ExcelMetaDataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) : base
(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// Builds the full layout first, so the relabel below edits a field that already exists.
        /// </summary>
        public override ExcelBasicMetaData GetMetaData()
        {
            ExcelBasicMetaData metaData = AllocationGetMetaData();
            // Change description to match sage presentation.
            var field = metaData.MetaDataFields.Item((TaxSettlementAccountDTO x) => x.Account);
            // AddHeaderRanges registered this field with the heading "Customers", so the final
            // heading shown is "Customer".
            field.RangeHeading = "Customer";
            field.Description = "Customer";
            return metaData;
        }

        protected ExcelBasicMetaData AllocationGetMetaData()
        {
            ExcelBasicMetaData metaData = new ExcelBasicMetaData();

            // Group heading list used for multiple sheets
            ExcelDisplayGroupList grouList = metaData.GroupHeadingsList;
            // Clearing first means the list holds only the two groups added below, whatever it
            // held before.
            grouList.Clear();
            grouList.Add(new ExcelDisplayGroup(LedgerAllocationHeader, "Account Details"));
            grouList.Add(new ExcelDisplayGroup(LedgerAllocationCreditDetail, "Allocation Details"));

            // Ranges are added after the groups because each one names its group by the same
            // string used here.
            AddHeaderRanges(metaData);
            AddDetailRanges(metaData);
            AddCompanyRange(metaData);

            // Key Range - Behind the scenes range which cannot be seen/manipulated by the end user, should have unique value, used to seperate and match data together
            metaData.KeyRange = ExUtils.GetFullPropertyName<TaxSettlementDetailDTO>(x => x.Reference);
            metaData.HasDownloadOnlyRanges = false;
            return metaData;
        }

        protected virtual void AddCompanyRange(ExcelBasicMetaData metaData)
        {
            // Registered with HeadDetailInd.Unspecified and an empty group name, so the company
            // range belongs to neither display group.
            metaData.MetaDataFields.Add((TaxSettlementCreditNoteBaseDTO x) => x.Company, HeadDetailInd.Unspecified, string.Empty);
        }

        protected virtual void AddHeaderRanges(ExcelBasicMetaData metaData)
        {
            // The account is read-only, can act as a header and has a blank range.
            var accountField = metaData.MetaDataFields.Add((TaxSettlementAccountDTO x) => x.Account, _header, LedgerAllocationHeader, "Customers");
            accountField.SpecialProperties = ExcelSpecialProperties.ReadOnly;
            accountField.CanBeHeader = true;
            accountField.BlankRangeExists = true;

            // Short name and name are marked DownloadOnlyRange.
            metaData.MetaDataFields.Add((TaxSettlementAccountDTO x) => x.ShortName, _header, LedgerAllocationHeader, "Short Name").SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            metaData.MetaDataFields.Add((TaxSettlementAccountDTO x) => x.Name, _header, LedgerAllocationHeader, "Name").SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;

            // The header reference is read-only and has a blank range, like the account.
            var referenceField = metaData.MetaDataFields.Add((TaxSettlementAccountDTO x) => x.Reference, _header, LedgerAllocationHeader);
            referenceField.SpecialProperties = ExcelSpecialProperties.ReadOnly;
            referenceField.BlankRangeExists = true;
            metaData.MetaDataFields.Add((TaxSettlementAccountDTO x) => x.SecondReference, _header, LedgerAllocationHeader);

            metaData.MetaDataFields.Add((TaxSettlementAccountDTO x) => x.TransactionDate, _header, LedgerAllocationHeader);
        }

        protected virtual void AddDetailRanges(ExcelBasicMetaData metaData)
        {
            // This detail Reference field is the one AllocationGetMetaData names as the key range.
            // This method sets no special property on it.
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.Reference, _headerDetail, LedgerAllocationCreditDetail);
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.SecondReference, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.Value, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;

            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.TransactionDate, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.DueDate, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.Type, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            // Outstanding is left without DownloadOnlyRange, unlike most fields around it.
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.Outstanding, _headerDetail, LedgerAllocationCreditDetail);
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.Discount, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.DiscountDue, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.Query, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.Status, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            // Both version checks add a field only when the value from _versionFunc is above 17.
            // For example, 17 leaves out IsSettledImmediately and TaxDiscountAmount, and 18 adds
            // both.
            if (_versionFunc() > 17)
            {
                metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.IsSettledImmediately, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            }
            if (_versionFunc() > 17)
            {
                metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.TaxDiscountAmount, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.DownloadOnlyRange;
            }
            // Added last and shown as "Credit Amount". It has no special property set, so with
            // Reference and Outstanding it is one of the three detail fields that this code does
            // not mark DownloadOnlyRange.
            metaData.MetaDataFields.Add((TaxSettlementDetailDTO x) => x.AllocateAmount, _headerDetail, LedgerAllocationCreditDetail, "Credit Amount");
        }
    }
}
