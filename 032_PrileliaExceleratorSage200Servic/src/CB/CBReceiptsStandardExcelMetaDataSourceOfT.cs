/*
 * GetMetaData builds a new layout on every call. It declares the display groups and adds the
 * header fields while a blank range is the default. It adds the non-standard currency header
 * fields under that same default, then turns the default off before adding the detail lines and
 * the company field. Header fields come from TDTO, line fields from TDetail and the company from
 * TBase. A line's nominal account, goods amount and project code make up its key.
 */
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;

namespace Prilelia.Excelerator.Sage200.Services.CB
{
    /// <summary>
    /// The cash book receipt or payment layout: the bank and cheque header, its non-standard
    /// currency ranges, and the nominal analysis lines with tax and project analysis. IsReceipt
    /// only changes the headings; the lookups are attached by the module's browse objects.
    /// </summary>
    public abstract class CBReceiptsStandardExcelMetaDataSource<TBase, TDTO, TDetail> : IExcelMetaDataSource
        where TBase : CBCommonDTOBase where TDTO : CBCommonDTO where TDetail : CBReceiptDetailDTO
    {
        /// <summary>
        /// Defaults to false, so payment headings are used unless it is set. True gives "CB
        /// Receipt" and "CB Receipt Detail"; false gives "CB Payment" and "CB Payment Detail".
        /// </summary>
        public bool IsReceipt { get; set; }

        /// <summary>
        /// Each call builds a new layout, so IsReceipt applies from the next call.
        /// </summary>
        public virtual ExcelBasicMetaData GetMetaData()
        {
            var retVal = new ExcelBasicMetaData();
            var groups = retVal.GroupHeadingsList;
            // Clearing first means the layout holds only the seven groups added below, whatever
            // the new object started with.
            groups.Clear();
            groups.Add(new ExcelDisplayGroup(CBRangeNames.CBReceiptHeader, IsReceipt ? "CB Receipt" : "CB Payment"));
            // The third argument nests a group under a parent. The non-standard currency and
            // project analysis header groups sit under the header, and the tax, bank charge and
            // project line groups sit under the detail group.
            groups.Add(new ExcelDisplayGroup(CBRangeNames.NonStandardCurrency, "Non-standard Currency", CBRangeNames.CBReceiptHeader));
            groups.Add(new ExcelDisplayGroup(CBRangeNames.CBReceiptDetail, IsReceipt ? "CB Receipt Detail" : "CB Payment Detail"));
            groups.Add(new ExcelDisplayGroup(CBRangeNames.StandardDetailCurrency, "Standard Currency Detail", CBRangeNames.CBReceiptDetail));
            groups.Add(new ExcelDisplayGroup(CBRangeNames.NonStandardDetailCurrency, "Non-standard Currency Detail", CBRangeNames.CBReceiptDetail));
            groups.Add(new ExcelDisplayGroup(CBRangeNames.ProjectAnalysisDetails, "Project Analysis Details", CBRangeNames.CBReceiptDetail));
            groups.Add(new ExcelDisplayGroup(CBRangeNames.ProjectAnalysisHeader, "Project Analysis", CBRangeNames.CBReceiptHeader));

            var fields = retVal.MetaDataFields;
            // Header fields have a blank range unless a field overrides that.
            fields.DefaultBlankRangeExists = true;
            fields.DefaultSpecialProperties = ExcelSpecialProperties.None;

            fields.Add<TDTO>(x => x.BankReference, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader).CanBeHeader();
            fields.Add<TDTO>(x => x.AccountDescription, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader);
            fields.Add<TDTO>(x => x.SortCode, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader);
            fields.Add<TDTO>(x => x.AccountNumber, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader);
            fields.Add<TDTO>(x => x.ChequeNo, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader);
            fields.Add<TDTO>(x => x.SecondReference, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader);
            // Exchange rates keep six decimal places and money values keep two.
            fields.Add<TDTO>(x => x.ExchangeRateBankToBaseCurrency, HeadDetailInd.Header, CBRangeNames.NonStandardCurrency).DecimalPlaces = 6;
            // The transaction date and the cheque amount opt out of the blank range that the other
            // header fields get.
            fields.Add<TDTO>(x => x.TransactionDate, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader).BlankRangeExists = false;
            fields.Add<TDTO>(x => x.Narrative, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader);
            var chequeAmount = fields.Add<TDTO>(x => x.ChequeAmount, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader);
            chequeAmount.DecimalPlaces = 2;
            chequeAmount.BlankRangeExists = false;
            // Placed in the project analysis header group rather than the main header group.
            fields.Add<TDTO>(x => x.AsCostElseRevenue, HeadDetailInd.Header, CBRangeNames.ProjectAnalysisHeader);
            var nonVatable = fields.Add<TDTO>(x => x.IsNonVatable, HeadDetailInd.Header, CBRangeNames.CBReceiptHeader);
            nonVatable.CanBeHeader = true;
            nonVatable.Tooltip = "Enter Y to produce a non-vatable receipt or payment";

            // Added before the defaults are reset, so they take the header defaults.
            AddNonStandardCurrencyRanges(fields);
            // Reset here so the detail lines and the company field below get no blank range unless
            // they ask for one, and none of them does.
            fields.DefaultBlankRangeExists = false;
            AddDetailRanges(fields);

            // The company belongs to no display group and is neither header nor detail. It is tied
            // to the sage_company browse column and kept out of the mirror download.
            var company = fields.Add<TBase>(x => x.Company, HeadDetailInd.None, null, "Sage Company");
            company.BrowseColumn = "sage_company";
            company.AddMirrorDownload = false;

            // All three key ranges are detail fields added in AddDetailRanges, so removing one of
            // those fields leaves a key with no matching range.
            retVal.KeyRange = ExUtils.GetFullPropertyName<TDetail>(x => x.NominalAccountDTO.AccountReference);
            retVal.ExtraKeyRanges.Add(ExUtils.GetFullPropertyName<TDetail>(x => x.GoodsAmount));
            retVal.ExtraKeyRanges.Add(ExUtils.GetFullPropertyName<TDetail>(x => x.ProjectAccountingDTO.ProjectCode));
            // False fits the fields here, because none of them is marked download-only.
            retVal.HasDownloadOnlyRanges = false;
            return retVal;
        }

        /// <summary>
        /// Runs while a blank range is still the default, so every field here gets one except
        /// GoodsAmount and TaxAmount, which switch it off. All of them are header fields in the
        /// non-standard currency group.
        /// </summary>
        private void AddNonStandardCurrencyRanges(ExcelBasicMetaDataList fields)
        {
            var goods = fields.Add<TDTO>(x => x.GoodsAmount, HeadDetailInd.Header, CBRangeNames.NonStandardCurrency);
            goods.DecimalPlaces = 2;
            goods.BlankRangeExists = false;
            fields.Add<TDTO>(x => x.ChequeCurrency, HeadDetailInd.Header, CBRangeNames.NonStandardCurrency);
            fields.Add<TDTO>(x => x.TaxCodeShort, HeadDetailInd.Header, CBRangeNames.NonStandardCurrency);
            fields.Add<TDTO>(x => x.TaxCode, HeadDetailInd.Header, CBRangeNames.NonStandardCurrency);
            fields.Add<TDTO>(x => x.TaxRate, HeadDetailInd.Header, CBRangeNames.NonStandardCurrency).DecimalPlaces = 2;
            var tax = fields.Add<TDTO>(x => x.TaxAmount, HeadDetailInd.Header, CBRangeNames.NonStandardCurrency);
            tax.DecimalPlaces = 2;
            tax.BlankRangeExists = false;
            fields.Add<TDTO>(x => x.ExchangeRate, HeadDetailInd.Header, CBRangeNames.NonStandardCurrency).DecimalPlaces = 6;
        }

        /// <summary>
        /// Runs after the blank-range default is off. Plain line values go in the detail group. Tax
        /// fields go in the standard currency detail group, bank charges in the non-standard one,
        /// and project fields in project analysis.
        /// </summary>
        private void AddDetailRanges(ExcelBasicMetaDataList fields)
        {
            var detail = CBRangeNames.CBReceiptDetail;
            fields.Add<TDetail>(x => x.NominalAccountDTO.AccountReference, HeadDetailInd.Detail, detail);
            fields.Add<TDetail>(x => x.NominalAccountDTO.CostCentre, HeadDetailInd.Detail, detail);
            fields.Add<TDetail>(x => x.NominalAccountDTO.Department, HeadDetailInd.Detail, detail);
            fields.Add<TDetail>(x => x.NominalAccountDTO.Name, HeadDetailInd.Detail, detail);
            fields.Add<TDetail>(x => x.Reference, HeadDetailInd.Detail, detail);
            // Shown as "Narrative" to match the header narrative column.
            fields.Add<TDetail>(x => x.Description, HeadDetailInd.Detail, detail, "Narrative");
            fields.Add<TDetail>(x => x.TransactionDate, HeadDetailInd.Detail, detail);
            // The goods, tax and gross amounts get the headings Goods Value, Tax Value and Gross
            // Value.
            var goods = fields.Add<TDetail>(x => x.GoodsAmount, HeadDetailInd.Detail, detail, "Goods Value");
            goods.DecimalPlaces = 2;
            fields.Add<TDetail>(x => x.TaxCodeShort, HeadDetailInd.Detail, CBRangeNames.StandardDetailCurrency);
            fields.Add<TDetail>(x => x.TaxCode, HeadDetailInd.Detail, CBRangeNames.StandardDetailCurrency);
            // Unlike the header tax rate, the line tax rate has no decimal places set.
            fields.Add<TDetail>(x => x.TaxRate, HeadDetailInd.Detail, CBRangeNames.StandardDetailCurrency);
            fields.Add<TDetail>(x => x.TaxAmount, HeadDetailInd.Detail, CBRangeNames.StandardDetailCurrency, "Tax Value").DecimalPlaces = 2;
            fields.Add<TDetail>(x => x.ValueToBill, HeadDetailInd.Detail, detail).DecimalPlaces = 2;
            fields.Add<TDetail>(x => x.TransactionAnalysisCode, HeadDetailInd.Detail, detail);
            fields.Add<TDetail>(x => x.GrossAmount, HeadDetailInd.Detail, detail, "Gross Value").DecimalPlaces = 2;
            fields.Add<TDetail>(x => x.BankCharges, HeadDetailInd.Detail, CBRangeNames.NonStandardDetailCurrency).DecimalPlaces = 2;
            fields.Add<TDetail>(x => x.ProjectAccountingDTO.ProjectCode, HeadDetailInd.Detail, CBRangeNames.ProjectAnalysisDetails);
            fields.Add<TDetail>(x => x.ProjectAccountingDTO.ProjectCodeTitle, HeadDetailInd.Detail, CBRangeNames.ProjectAnalysisDetails);
            fields.Add<TDetail>(x => x.ProjectAccountingDTO.ProjectItem, HeadDetailInd.Detail, CBRangeNames.ProjectAnalysisDetails);
        }
    }
}
