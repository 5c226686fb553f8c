/*
 * LedgerGetMetaData builds a new layout on each call. It declares three display groups, then adds
 * fields in passes, each under list defaults set just before it. The passes are: the update status
 * on its own; the mandatory and reference header fields with a blank range; the header values and
 * totals without one; and the nominal lines and their project analysis with header use turned off.
 * GetMetaData just returns that result. The lines are keyed by nominal account.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.Ledger
{
    /// <summary>
    /// The layout shared by sales and purchase invoices and credit notes: the trading header
    /// (account, references, dates, totals), the nominal analysis lines with their tax, and the
    /// lines' project analysis. The modules add their own ranges to LedgerGetMetaData's result.
    /// </summary>
    public abstract class LedgerExcelMetadataSource<THeader, TDetail> : MetaDataSourceBase
        where THeader : LedgerDTO where TDetail : LedgerDetailDTO
    {
        /// <summary>
        /// The group names are protected, so subclasses can nest their own groups under the trading
        /// header or trading detail.
        /// </summary>
        protected const string TradingHeader = "TradingHeader";
        protected const string TradingDetail = "TradingDetail";
        protected const string ProjectAnalysisDetails = "ProjectAnalysisDetails";

        /// <summary>
        /// Both arguments go to MetaDataSourceBase unchanged.
        /// </summary>
        protected LedgerExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// Expression-bodied, so GetMetaData and LedgerGetMetaData give the same layout unless a
        /// subclass overrides GetMetaData.
        /// </summary>
        public override ExcelBasicMetaData GetMetaData() => LedgerGetMetaData();

        protected ExcelBasicMetaData LedgerGetMetaData()
        {
            // A new ExcelBasicMetaData is made per call, so changes a caller makes to a returned
            // layout do not reach later calls.
            var metaData = new ExcelBasicMetaData();
            var groups = metaData.GroupHeadingsList;
            groups.Add(new ExcelDisplayGroup(TradingHeader, "Invoice"));
            groups.Add(new ExcelDisplayGroup(TradingDetail, "Nominal Analysis"));
            // Project analysis is nested under the nominal analysis group, so it belongs to the
            // lines.
            groups.Add(new ExcelDisplayGroup(ProjectAnalysisDetails, "Project Analysis", TradingDetail));

            var fields = metaData.MetaDataFields;
            // Added before any default is set here, so it takes the list's starting defaults. Its
            // empty group keeps it out of the three groups above.
            fields.Add<THeader>(x => x.UpdateStatus, HeadDetailInd.Header, "", "Update Status")
                .Tooltip = "This range will show the status of a record - new, update or invalid";

            // The account is the control range; the header ranges are mandatory text with a blank
            // range until the defaults are reset for the values.
            fields.DefaultBlankRangeExists = true;
            fields.Add<THeader>(x => x.AccountReference, HeadDetailInd.Header, TradingHeader, "Account")
                .IsMandatory().IsControlRange();
            fields.Add<THeader>(x => x.Name, HeadDetailInd.Header, TradingHeader);
            fields.Add<THeader>(x => x.ShortName, HeadDetailInd.Header, TradingHeader);
            fields.Add<THeader>(x => x.DocumentType, HeadDetailInd.Header, TradingHeader)
                .Tooltip("Invoice or Credit Note");
            // Reference and InvoiceDate are the other mandatory header fields, so a header needs
            // an account, a reference and an invoice date.
            fields.Add<THeader>(x => x.Reference, HeadDetailInd.Header, TradingHeader).IsMandatory();
            fields.Add<THeader>(x => x.SecondReference, HeadDetailInd.Header, TradingHeader);
            fields.Add<THeader>(x => x.InvoiceDate, HeadDetailInd.Header, TradingHeader).IsMandatory();
            fields.Add<THeader>(x => x.DueDate, HeadDetailInd.Header, TradingHeader);

            fields.DefaultBlankRangeExists = false;
            // Money values below keep two decimals and the exchange rate keeps six; Discount and
            // DiscountDays have no decimal places set.
            fields.Add<THeader>(x => x.GoodsValue, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2);
            fields.Add<THeader>(x => x.TaxValue, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2);
            fields.Add<THeader>(x => x.GrossValue, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2);
            fields.Add<THeader>(x => x.Discount, HeadDetailInd.Header, TradingHeader);
            fields.Add<THeader>(x => x.DiscountValue, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2);
            fields.Add<THeader>(x => x.DiscountDays, HeadDetailInd.Header, TradingHeader);
            fields.Add<THeader>(x => x.TaxDiscountAmount, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2);
            // Download-only, as are the tax and nominal analysis totals, the allocated value, the
            // fully-allocated flag and the URN after it.
            fields.Add<THeader>(x => x.DiscountedInvoiceTotal, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2).IsDownloadOnly();
            fields.Add<THeader>(x => x.IsSettledImmediately, HeadDetailInd.Header, TradingHeader);
            fields.Add<THeader>(x => x.ExchangeRate, HeadDetailInd.Header, TradingHeader).DecimalPlaces(6);
            fields.Add<THeader>(x => x.TaxAnalysisTotal, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2).IsDownloadOnly();
            fields.Add<THeader>(x => x.NominalAnalysisTotal, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2).IsDownloadOnly();
            fields.Add<THeader>(x => x.AllocatedValue, HeadDetailInd.Header, TradingHeader).DecimalPlaces(2).IsDownloadOnly();
            fields.Add<THeader>(x => x.IsFullyAllocated, HeadDetailInd.Header, TradingHeader).IsDownloadOnly();
            fields.Add<THeader>(x => x.URN, HeadDetailInd.Header, TradingHeader)
                .IsDownloadOnly().Tooltip("The posted transaction's unique reference number.");

            // The lines: the nominal account is the key of each line.
            fields.DefaultCanBeHeader = false;
            // This is the only line field that turns a blank range back on, because the default
            // has been off since the header values.
            fields.Add<TDetail>(x => x.NominalAccountDTO.AccountReference, HeadDetailInd.Detail, TradingDetail, "Nominal Account")
                .BlankRangeExists();
            fields.Add<TDetail>(x => x.NominalAccountDTO.CostCentre, HeadDetailInd.Detail, TradingDetail);
            fields.Add<TDetail>(x => x.NominalAccountDTO.Department, HeadDetailInd.Detail, TradingDetail);
            // The nominal name and the project title are the two download-only line fields.
            fields.Add<TDetail>(x => x.NominalAccountDTO.Name, HeadDetailInd.Detail, TradingDetail).IsDownloadOnly();
            fields.Add<TDetail>(x => x.Narrative, HeadDetailInd.Detail, TradingDetail);
            // Amount appears under the heading Net Amount.
            fields.Add<TDetail>(x => x.Amount, HeadDetailInd.Detail, TradingDetail, "Net Amount").DecimalPlaces(2);
            fields.Add<TDetail>(x => x.TaxCodeShort, HeadDetailInd.Detail, TradingDetail);
            fields.Add<TDetail>(x => x.TaxCode, HeadDetailInd.Detail, TradingDetail);
            fields.Add<TDetail>(x => x.TaxRate, HeadDetailInd.Detail, TradingDetail);
            fields.Add<TDetail>(x => x.TaxValue, HeadDetailInd.Detail, TradingDetail).DecimalPlaces(2);
            fields.Add<TDetail>(x => x.DiscountValue, HeadDetailInd.Detail, TradingDetail).DecimalPlaces(2);
            fields.Add<TDetail>(x => x.TaxDiscountAmount, HeadDetailInd.Detail, TradingDetail).DecimalPlaces(2);
            fields.Add<TDetail>(x => x.TransactionAnalysis, HeadDetailInd.Detail, TradingDetail);

            // Project fields go to the nested project group, and UnitCost keeps two decimals.
            fields.Add<TDetail>(x => x.ProjectAccountingDTO.ProjectCode, HeadDetailInd.Detail, ProjectAnalysisDetails);
            fields.Add<TDetail>(x => x.ProjectAccountingDTO.ProjectCodeTitle, HeadDetailInd.Detail, ProjectAnalysisDetails).IsDownloadOnly();
            fields.Add<TDetail>(x => x.ProjectAccountingDTO.ProjectItem, HeadDetailInd.Detail, ProjectAnalysisDetails);
            fields.Add<TDetail>(x => x.ProjectAccountingDTO.UnitCost, HeadDetailInd.Detail, ProjectAnalysisDetails).DecimalPlaces(2);

            // The key is the same nominal account range that carries the lines' blank range.
            metaData.KeyRange = ExUtils.GetFullPropertyName<TDetail>(x => x.NominalAccountDTO.AccountReference);
            return metaData;
        }
    }
}
