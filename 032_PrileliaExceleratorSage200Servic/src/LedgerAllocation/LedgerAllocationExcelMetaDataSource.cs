/*
 * Builds the Excel layout metadata for a ledger allocation sheet, generic over the bank,
 * allocation header and allocation detail DTO types. AllocationGetMetaData is the entry point: it
 * creates one ExcelBasicMetaData, registers the group headings, then calls the overridable Add*
 * methods in a fixed order, each appending fields to the same MetaDataFields list. It finishes by
 * recording the key properties used to match rows to header and detail records. The bank charges
 * array size comes from the options configuration service, and the detail fields depend on the
 * version function passed to the constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.LedgerAllocation
{
    public abstract class LedgerAllocationExcelMetaDataSource<TBank, THeader, TDetail>
        : MetaDataSourceBase where TBank : BankAllocationBaseDTO
        where THeader : TraderAllocationDTO
        where TDetail : AllocationDetailDTO
    {
        private readonly HeadDetailInd _header = HeadDetailInd.Header;
        private readonly HeadDetailInd _headerDetail = HeadDetailInd.HeaderDetail;

        /// <summary>
        /// Group keys used both when registering headings and when assigning fields to groups, so
        /// an override changes both sides together.
        /// </summary>
        protected virtual string BankDetails { get; set; } = "AllocationBankDetails";
        protected virtual string LedgerAllocationHeader { get; set; } = "LedgerAllocationHeader";
        protected virtual string LedgerAllocationCreditDetail { get; set; } = "LedgerAllocationDetail";
        protected virtual string BankChargesKey { get; set; } = "BankCharges";
        protected virtual string ForeignCurrencyDetail { get; set; } = "Non-StandardCurrency";
        protected virtual string AllocationHeader { get; set; } = "Allocation";
        abstract protected string LedgerAllocationHeaderDescription { get; set; }
        /// <summary>
        /// Caption for the cash item group registered in AllocationGetMetaData; each subclass
        /// supplies its own.
        /// </summary>
        abstract protected string CashItemHeading { get; }
        /// <summary>
        /// versionFunc goes to the base class and is invoked again on each AddDetailRanges call
        /// rather than being read once here.
        /// </summary>
        protected LedgerAllocationExcelMetaDataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        protected ExcelBasicMetaData AllocationGetMetaData()
        {
            var data = new ExcelBasicMetaData();
            var headings = data.GroupHeadingsList;
            // Clearing first leaves the heading list holding only the groups added below plus the
            // bank charge groups added later.
            headings.Clear();
            headings.Add(new ExcelDisplayGroup(BankDetails, "Bank Details"));
            headings.Add(new ExcelDisplayGroup(LedgerAllocationHeader, CashItemHeading));
            headings.Add(new ExcelDisplayGroup(AllocationHeader, "Allocation"));
            // Unlike the other headings, this one takes LedgerAllocationHeader as a third
            // argument, the same form the bank charge groups use with ForeignCurrencyDetail.
            headings.Add(new ExcelDisplayGroup(ForeignCurrencyDetail, "Non-Standard Currency", LedgerAllocationHeader));
            headings.Add(new ExcelDisplayGroup(LedgerAllocationCreditDetail, "Allocation Details"));

            // The call order sets the order in which fields are appended to MetaDataFields: bank,
            // account header, receipt, detail, then bank charges.
            AddBankRanges(data);
            AddAllocationHeaderRange(data);
            AddReceiptRanges(data);
            AddDetailRanges(data);

            AddBankCharges(data);

            //So we can populate the records correctly
            data.NewExtraKeyRanges.Add(typeof(TDetail).Name, new List<string> { ExUtils.GetFullPropertyName<TDetail>(x => x.Reference) });
            // THeader is keyed on Reference plus Account and TDetail on Reference plus URN; the
            // Add calls below index entries created just above, so these two lines must come
            // first.
            data.NewExtraKeyRanges.Add(typeof(THeader).Name, new List<string> { ExUtils.GetFullPropertyName<THeader>(x => x.Reference) });
            data.NewExtraKeyRanges[typeof(THeader).Name].Add(ExUtils.GetFullPropertyName<THeader>(p => p.Account));
            data.NewExtraKeyRanges[typeof(TDetail).Name].Add(ExUtils.GetFullPropertyName<TDetail>(p => (object)p.URN));
            data.HasDownloadOnlyRanges = false;
            return data;
        }

        protected virtual void AddBankRanges(ExcelBasicMetaData metaData)
        {
            ExcelBasicMetaDataList mdList = metaData.MetaDataFields;

            // The bank code may be blank and may act as a header, while the name is browse-only
            // and the company is added with no group or caption, looked up through the
            // sage_company browse column.
            ExcelBasicMetaDataField f = mdList.Add<TBank>(x => x.BankCode, HeadDetailInd.Detail, BankDetails,
                "Bank Code");
            f.BlankRangeExists = true;
            f.CanBeHeader = true;

            mdList.Add<TBank>(x => x.BankName, HeadDetailInd.Detail, BankDetails, "Bank Name")
                .SpecialProperties = ExcelSpecialProperties.Browse;
            mdList.Add<TBank>(x => x.Company, HeadDetailInd.Detail, String.Empty).BrowseColumn = "sage_company";
        }

        protected virtual void AddBankCharges(ExcelBasicMetaData metaData)
        {
            //Add the heading
            int arraySize = OptionsConfigurationService.GetIntegerValue("BankChargesArraySize");
            // A configured size of 0 falls back to 5. With size 3 and the default key this adds
            // groups BankCharges1 to BankCharges3, captioned BankCharges_1 to BankCharges_3.
            if (arraySize == 0)
                arraySize = 5;

            for (int i = 1; i <= arraySize; i++)
                metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(BankChargesKey + i,
                    $"{BankChargesKey}_{i}", ForeignCurrencyDetail));

            ExcelBasicMetaDataList list = metaData.MetaDataFields;
            // BankCharges is registered as a plain header field here and again below as array
            // metadata describing the per-element columns.
            list.Add<THeader>(x => x.BankCharges, _header);
            list.Add<THeader>(x => (object)x.TraderChequeValue, _header,
                ForeignCurrencyDetail, "Trader Cheque Value");
            list.Add<THeader>(x => (object)x.ExchangeRate, _header,
                ForeignCurrencyDetail, "Exchange Rate").DecimalPlaces = 6;

            ExcelArrayMetaData arrayMD =
                metaData.ExcelArrayMetaDataList.Add<THeader>(x => x.BankCharges);
            arrayMD.SubGroup = BankChargesKey;
            // Uses the same arraySize as the heading loop, so the array length matches the number
            // of numbered bank charge groups.
            arrayMD.ArrayLength = arraySize;
            ExcelBasicMetaDataList arr = arrayMD.ExcelBasicMetaDataList;
            // Each BankChargeDTO property becomes one column per array element, all in the
            // BankChargesKey subgroup; the Charges column is captioned Amount.
            arr.Add<BankChargeDTO>(x => x.AccountReference, _header, BankChargesKey);
            arr.Add<BankChargeDTO>(x => x.CostCentre, _header, BankChargesKey);
            arr.Add<BankChargeDTO>(x => x.Department, _header, BankChargesKey);
            arr.Add<BankChargeDTO>(x => x.Name, _header, BankChargesKey);
            arr.Add<BankChargeDTO>(x => (object)x.Charges, _header, BankChargesKey).RangeHeading = "Amount";
            arr.Add<BankChargeDTO>(x => x.Narrative, _header, BankChargesKey);
        }


        protected virtual void AddReceiptRanges(ExcelBasicMetaData metaData)
        {
            ExcelBasicMetaDataField f;
            ExcelBasicMetaDataList mList = metaData.MetaDataFields;
            // URN, Reference and SecondReference are header-only; Reference is marked System.
            mList.Add<THeader>(x => (object)x.URN, _header, LedgerAllocationHeader);
            mList.Add<THeader>(x => x.Reference, _header,
                LedgerAllocationHeader).SpecialProperties = ExcelSpecialProperties.System;
            mList.Add<THeader>(x => x.SecondReference, _header, LedgerAllocationHeader);
            // The cash amount, allocation and discount fields are header-detail, may act as
            // headers and show 2 decimal places; only Cash Amount also has a blank range.
            f = mList.Add<THeader>(x => (object)x.CashAmount, HeadDetailInd.HeaderDetail,
                LedgerAllocationHeader, "Cash Amount");
            f.BlankRangeExists = true;
            f.CanBeHeader = true;
            f.DecimalPlaces = 2;
            f = mList.Add<THeader>(x => (object)x.AllocateThisTime, HeadDetailInd.HeaderDetail,
                LedgerAllocationHeader, "Alloc This Time");
            f.CanBeHeader = true;
            f.DecimalPlaces = 2;
            f = mList.Add<THeader>(x => (object)x.SettlementDiscount, HeadDetailInd.HeaderDetail,
                LedgerAllocationHeader, "Settl Disc");
            f.CanBeHeader = true;
            f.DecimalPlaces = 2;
            f = mList.Add<THeader>(x => (object)x.CashDate, HeadDetailInd.HeaderDetail,
                LedgerAllocationHeader, "Cash Date");
            f.CanBeHeader = true;
            mList.Add<THeader>(x => x.ChequeCurrency, HeadDetailInd.HeaderDetail,
                LedgerAllocationHeader, "Cheque Currency");
        }

        protected virtual void AddAllocationHeaderRange(ExcelBasicMetaData metaData)
        {
            ExcelBasicMetaDataField f;
            ExcelBasicMetaDataList mList = metaData.MetaDataFields;
            // Account is the one field here set to carry forward blanks, so a blank account cell
            // can take the value above it; it is also System, may be blank and may act as a
            // header.
            f = mList.Add<THeader>(x => x.Account, HeadDetailInd.HeaderDetail,
                String.Empty, "Account");
            f.SpecialProperties = ExcelSpecialProperties.System;
            f.CanBeHeader = true;
            f.BlankRangeExists = true;
            f.CarryForwardBlanks = true;
            // Short name, account name and balance are browse-only header fields. Account name and
            // balance may also act as headers, while the allocation date carries no special
            // property.
            mList.Add<THeader>(x => x.ShortName, _header, String.Empty,
                "Short Name").SpecialProperties = ExcelSpecialProperties.Browse;
            mList.Add<THeader>(x => (object)x.TransactionDate, _header, String.Empty, "Allocation Date");
            f = mList.Add<THeader>(x => x.Name, _header, String.Empty, "Account Name");
            f.SpecialProperties = ExcelSpecialProperties.Browse;
            f.CanBeHeader = true;
            f = mList.Add<THeader>(x => (object)x.AccountBalance, _header,
                String.Empty, "Balance");
            f.SpecialProperties = ExcelSpecialProperties.Browse;
            f.CanBeHeader = true;
        }

        protected virtual void AddDetailRanges(ExcelBasicMetaData metaData)
        {
            ExcelBasicMetaDataField f;
            ExcelBasicMetaDataList mList = metaData.MetaDataFields;
            // Every detail field is header-detail in the allocation details group. Reference and
            // AllocateAmount carry no special property, Outstanding allows a blank range, and the
            // remaining fields are browse-only.
            f = mList.Add<TDetail>(x => x.Reference, _headerDetail, LedgerAllocationCreditDetail);
            f = mList.Add<TDetail>(x => (object)x.URN, _headerDetail,
                LedgerAllocationCreditDetail);
            f.SpecialProperties = ExcelSpecialProperties.Browse;
            f = mList.Add<TDetail>(x => x.SecondReference, _headerDetail,
                LedgerAllocationCreditDetail);
            f.SpecialProperties = ExcelSpecialProperties.Browse;
            mList.Add<TDetail>(x => (object)x.Value, _headerDetail,
                LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.Browse;
            mList.Add<TDetail>(x => (object)x.TransactionDate,
                _headerDetail, LedgerAllocationCreditDetail).SpecialProperties =
                ExcelSpecialProperties.Browse;
            mList.Add<TDetail>(x => (object)x.DueDate, _headerDetail,
                LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.Browse;
            mList.Add<TDetail>(x => (object)x.Type, _headerDetail,
                LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.Browse;
            mList.Add<TDetail>(x => (object)x.Outstanding, _headerDetail,
                LedgerAllocationCreditDetail).BlankRangeExists = true;
            mList.Add<TDetail>(x => (object)x.Discount, _headerDetail,
                LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.Browse;
            mList.Add<TDetail>(x => (object)x.DiscountDue, _headerDetail,
                LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.Browse;
            mList.Add<TDetail>(x => (object)x.AllocateAmount,
                _headerDetail, LedgerAllocationCreditDetail);
            mList.Add<TDetail>(x => (object)x.Query,
                _headerDetail, LedgerAllocationCreditDetail).SpecialProperties =
                ExcelSpecialProperties.Browse;
            mList.Add<TDetail>(x => (object)x.Status,
                _headerDetail, LedgerAllocationCreditDetail).SpecialProperties =
                ExcelSpecialProperties.Browse;

            // The settled-immediately column is added only when the version function returns more
            // than 17. For example, 18 adds it, while 17 leaves it out.
            if (_versionFunc.Invoke() > 17)
            {
                mList.Add<TDetail>(x => (object)x.IsSettledImmediately, _headerDetail, LedgerAllocationCreditDetail).SpecialProperties = ExcelSpecialProperties.Browse;
            }

        }
    }
}
