/*
 * Builds the Excel metadata that lays out a ledger allocation on a worksheet: bank details, the
 * trader allocation header, its detail lines and a fixed-size array of bank charges.
 * AllocationGetMetaData creates one ExcelBasicMetaData and registers five group headings. It then
 * calls the virtual Add methods in a fixed order, each appending fields to the same MetaDataFields
 * list, and finishes by adding extra key ranges. Derived classes supply the three DTO types, the
 * detail browse and the header description, and may override the group keys or any Add method. The
 * browse properties and LedgerAllocationAPI are read while the metadata is built, so they must be
 * assigned before AllocationGetMetaData is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator;
using Prilelia.Excelerator.MetaData;
using Prilelia.Excelerator.Plugin;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Excelerator.Browses;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice;

namespace Prilelia.Excelerator.Sage200.Finance
{
    /// <summary>
    /// The generic constraints tie each type parameter to a base DTO, so the property selectors
    /// below (BankCode, Reference, URN, BankCharges and others) compile against every concrete
    /// allocation type.
    /// </summary>
    public abstract class LedgerAllocationExcelMetaDataSource<TBank, THeader, TDetail> : MetaDataSourceBase
        where TBank : BankAllocationBaseDTO
        where THeader : TraderAllocationDTO
        where TDetail : AllocationDetailDTO
    {
        /// <summary>
        /// These keys serve as group heading ids in AllocationGetMetaData and as group names on
        /// fields, so overriding one renames both together.
        /// </summary>
        protected virtual string BankDetails { get; set; } = "AllocationBankDetails";
        protected virtual string LedgerAllocationHeader { get; set; } = "LedgerAllocationHeader";
        protected virtual string LedgerAllocationCreditDetail { get; set; } = "LedgerAllocationDetail";
        protected virtual string BankChargesKey { get; set; } = "BankCharges";
        protected virtual string ForeignCurrencyDetail { get; set; } = "Non-StandardCurrency";
        protected virtual string AllocationHeader { get; set; } = "Allocation";

        /// <summary>
        /// _header holds Both, not Header, so fields added with it are marked Both; _headerDetail
        /// holds Detail.
        /// </summary>
        private readonly HeadDetailInd _header = HeadDetailInd.Both;
        private readonly HeadDetailInd _headerDetail = HeadDetailInd.Detail;

        protected abstract string LedgerAllocationHeaderDescription { get; set; }

        /// <summary>
        /// AddDetailRanges calls this once for each of the Reference, URN and SecondReference
        /// detail fields.
        /// </summary>
        protected abstract IBrowse CreateDetailBrowseObject();
        public IBrowse NominalAccountsBrowse { get; set; }
        public IBrowse DepartmentsBrowse { get; set; }
        public IBrowse CostCentresBrowse { get; set; }
        public IBrowse TransactionAnalysisesBrowse { get; set; }
        public IBrowse DateBrowse { get; set; }
        public IBrowse BanksBrowse { get; set; }
        public IAPISageVersionProvider LedgerAllocationAPI { get; set; }
        public IBrowse CurrenciesBrowse { get; set; }
        /// <summary>
        /// Zero means unset; AddBankCharges replaces it with 5 and writes it back, so later calls
        /// see 5.
        /// </summary>
        public Int32 BankChargesArrayLength { get; set; }

        protected ExcelBasicMetaData AllocationGetMetaData()
        {
            // The AddBankCharges step appends one more group heading per bank charge after these
            // five.
            var result = new ExcelBasicMetaData();
            result.GroupHeadingsList.Clear();

            result.GroupHeadingsList.Add(new ExcelDisplayGroup(BankDetails, "Bank Details"));
            result.GroupHeadingsList.Add(new ExcelDisplayGroup(LedgerAllocationHeader, "Receipt Details"));
            result.GroupHeadingsList.Add(new ExcelDisplayGroup(AllocationHeader, "Allocation"));
            // The third argument is the same form used to place each bank-charge group under
            // ForeignCurrencyDetail; here it places the currency group under
            // LedgerAllocationHeader.
            result.GroupHeadingsList.Add(new ExcelDisplayGroup(ForeignCurrencyDetail, "Non-Standard Currency", LedgerAllocationHeader));
            result.GroupHeadingsList.Add(new ExcelDisplayGroup(LedgerAllocationCreditDetail, "Allocation Details"));

            AddBankRanges(result);
            AddAllocationHeaderRange(result);
            AddReceiptRanges(result);
            AddDetailRanges(result);
            AddBankCharges(result);

            // Keys are the type names. The header ends with [Reference, Account] and the detail
            // with [Reference, URN]; the Add calls must come before the indexer lookups below.
            result.NewExtraKeyRanges.Add(typeof(TDetail).Name, new List<String> { Utils.GetFullPropertyName<TDetail>(x => x.Reference) });
            result.NewExtraKeyRanges.Add(typeof(THeader).Name, new List<String> { Utils.GetFullPropertyName<THeader>(x => x.Reference) });

            result.NewExtraKeyRanges[typeof(THeader).Name].Add(Utils.GetFullPropertyName<THeader>(p => p.Account));
            result.NewExtraKeyRanges[typeof(TDetail).Name].Add(Utils.GetFullPropertyName<TDetail>(p => p.URN));

            result.HasDownloadOnlyRanges = false;
            return result;
        }

        protected virtual void AddBankRanges(ExcelBasicMetaData metaData)
        {
            var metaFields = metaData.MetaDataFields;
            // Add returns the new field and appends it, so Last() on the next lines sets more
            // properties on that same field.
            metaFields.Add<TBank>(x => x.BankCode, HeadDetailInd.Header, BankDetails, "Bank Code").BlankRangeExists = true;
            metaFields.Last().BrowseObject = BanksBrowse;
            metaFields.Last().CanBeHeader = true;
            metaFields.Add<TBank>(x => x.BankName, HeadDetailInd.Header, BankDetails, "Bank Name").SpecialProperties = ExcelSpecialProperties.ReadOnly;
            // Company goes in the empty group and is tied to the sage_company browse column rather
            // than shown under Bank Details.
            metaFields.Add<TBank>(x => x.Company, HeadDetailInd.Header, string.Empty).BrowseColumn = "sage_company";
        }

        protected virtual void AddBankCharges(ExcelBasicMetaData metaData)
        {
            // With 0 the loop below runs for i = 1..5. Group keys come out as
            // BankCharges1..BankCharges5, with labels BankCharges_1..BankCharges_5, all under
            // ForeignCurrencyDetail.
            if (BankChargesArrayLength == 0)
            {
                BankChargesArrayLength = 5; //Voodoo number to match Sage. 
            }

            for (int i = 1; i <= BankChargesArrayLength; i++)
            {
                metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(string.Concat(BankChargesKey, i.ToString()), string.Format("{0}_{1}", BankChargesKey, i.ToString()), ForeignCurrencyDetail));
            }

            var metaFields = metaData.MetaDataFields;
            // BankCharges is registered once here as a plain field and again below as an array
            // whose elements are BankChargeDTO.
            metaFields.Add<THeader>(x => x.BankCharges, _header, string.Empty);
            metaFields.Add<THeader>(x => x.TraderChequeValue, _header, ForeignCurrencyDetail, "Trader Cheque Value");
            metaFields.Add<THeader>(x => x.ExchangeRate, _header, ForeignCurrencyDetail, "Exchange Rate").DecimalPlaces = 6; 

            var xlsArrays = metaData.ExcelArrayMetaDataList;
            var xlsArray = xlsArrays.Add<THeader>(x => x.BankCharges);
            xlsArray.SubGroup = BankChargesKey;
            // Set from the same property used in the heading loop, so the array length always
            // equals the number of BankCharges groups.
            xlsArray.ArrayLength = BankChargesArrayLength;

            var subFields = xlsArray.ExcelBasicMetaDataList;
            // Each element field is placed in the BankChargesKey group. The first three get
            // browses that are read now, so a browse assigned later has no effect on this
            // metadata.
            subFields.Add<BankChargeDTO>(x => x.AccountReference, _header, BankChargesKey).BrowseObject = NominalAccountsBrowse;
            subFields.Add<BankChargeDTO>(x => x.CostCentre, _header, BankChargesKey).BrowseObject = CostCentresBrowse;
            subFields.Add<BankChargeDTO>(x => x.Department, _header, BankChargesKey).BrowseObject = DepartmentsBrowse;
            subFields.Add<BankChargeDTO>(x => x.Name, _header, BankChargesKey);
            subFields.Add<BankChargeDTO>(x => x.Charges, _header, BankChargesKey).RangeHeading = "Amount";
            subFields.Add<BankChargeDTO>(x => x.Narrative, _header, BankChargesKey);
        }

        protected virtual void AddReceiptRanges(ExcelBasicMetaData metaData)
        {
            var metaFields = metaData.MetaDataFields;
            metaFields.Add<THeader>(x => x.URN, _header, LedgerAllocationHeader);
            // Reference is write-once and is also the first extra key for THeader in
            // AllocationGetMetaData.
            metaFields.Add<THeader>(x => x.Reference, _header, LedgerAllocationHeader).SpecialProperties = ExcelSpecialProperties.WriteOnce;
            metaFields.Add<THeader>(x => x.SecondReference, _header, LedgerAllocationHeader);
            // Cash amount may be left blank, can act as a header value and is shown to two decimal
            // places.
            metaFields.Add<THeader>(x => x.CashAmount, HeadDetailInd.Both, LedgerAllocationHeader, "Cash Amount").BlankRangeExists = true;
            metaFields.Last().CanBeHeader = true;
            metaFields.Last().DecimalPlaces = 2;
            metaFields.Add<THeader>(x => x.AllocateThisTime, HeadDetailInd.Both, LedgerAllocationHeader, "Alloc This Time").CanBeHeader = true;
            metaFields.Last().DecimalPlaces = 2;

            metaFields.Add<THeader>(x => x.SettlementDiscount, HeadDetailInd.Both, LedgerAllocationHeader, "Settl Disc").CanBeHeader = true;
            metaFields.Last().DecimalPlaces = 2;
            metaFields.Add<THeader>(x => x.CashDate, HeadDetailInd.Both, LedgerAllocationHeader, "Cash Date").BrowseObject = DateBrowse;
            metaFields.Last().CanBeHeader = true;

            // No CanBeHeader is set here, unlike the other Both fields in this method.
            metaFields.Add<THeader>(x => x.ChequeCurrency, HeadDetailInd.Both, LedgerAllocationHeader, "Cheque Currency");
            metaFields.Last().BrowseObject = CurrenciesBrowse;
        }

        protected virtual void AddAllocationHeaderRange(ExcelBasicMetaData metaData)
        {
            var metaFields = metaData.MetaDataFields;
            // Account is write-once and the second THeader key. With CarryForwardBlanks set, blank
            // Account cells presumably take the value above, as BlankRangeExists also allows
            // blanks.
            metaFields.Add<THeader>(x => x.Account, HeadDetailInd.Both, string.Empty, "Account");
            metaFields.Last().SpecialProperties = ExcelSpecialProperties.WriteOnce;
            metaFields.Last().CanBeHeader = true;
            metaFields.Last().BlankRangeExists = true;
            metaFields.Last().CarryForwardBlanks = true;
            // Short name, account name and balance are read-only, so they are filled from the
            // selected account and not from user input.
            metaFields.Add<THeader>(x => x.ShortName, _header, string.Empty, "Short Name").SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Add<THeader>(x => x.AllocationDate, _header, string.Empty, "Allocation Date").BrowseObject = DateBrowse;
            metaFields.Add<THeader>(x => x.Name, _header, string.Empty, "Account Name");
            metaFields.Last().SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Last().CanBeHeader = true;
            metaFields.Add<THeader>(x => x.AccountBalance, _header, string.Empty, "Balance");
            metaFields.Last().SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Last().CanBeHeader = true;
        }

        protected virtual void AddDetailRanges(ExcelBasicMetaData metaData)
        {
            var metaFields = metaData.MetaDataFields;

            // Detail lines are mostly read-only. Only Reference, Outstanding and AllocateAmount
            // are left editable, and Reference plus URN form the TDetail key.
            metaFields.Add<TDetail>(x => x.Reference, _headerDetail, LedgerAllocationCreditDetail).BrowseObject = CreateDetailBrowseObject();
            metaFields.Add<TDetail>(x => x.URN, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Last().BrowseObject = CreateDetailBrowseObject();
            metaFields.Add<TDetail>(x => x.SecondReference, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Last().BrowseObject = CreateDetailBrowseObject();
            metaFields.Add<TDetail>(x => x.Value, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Add<TDetail>(x => x.TransactionDate, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Add<TDetail>(x => x.DueDate, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Add<TDetail>(x => x.Type, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Add<TDetail>(x => x.Outstanding, _headerDetail, LedgerAllocationCreditDetail);
            metaFields.Add<TDetail>(x => x.Discount, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Add<TDetail>(x => x.DiscountDue, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Add<TDetail>(x => x.AllocateAmount, _headerDetail, LedgerAllocationCreditDetail);
            metaFields.Add<TDetail>(x => x.Query, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            metaFields.Add<TDetail>(x => x.Status, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;

            // GetSageVersion must return a number; IsSettledImmediately is added only for versions
            // 18 and up, so on 17 or lower the detail range has one field fewer.
            // LedgerAllocationAPI must be non-null here or this line throws
            // NullReferenceException.
            if (LedgerAllocationAPI.GetSageVersion() > 17)
            {
                metaFields.Add<TDetail>(x => x.IsSettledImmediately, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.ReadOnly;
            }
        }
    }
}
