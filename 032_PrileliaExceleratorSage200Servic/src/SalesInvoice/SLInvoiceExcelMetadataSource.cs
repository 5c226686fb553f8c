/*
 * Builds sales ledger invoice metadata from the ledger metadata source. It adds a post code header
 * range, relabels the project accounting unit cost as a revenue rate, and adds a company range
 * that is browsed by column. A private helper maps a PartOf value onto the spreadsheet's
 * header/detail indicator.
 */
using Prilelia.Excelerator.Sage200.Services.Ledger;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Server.Types;
using System;


namespace Prilelia.Excelerator.Sage200.Services.SalesInvoice
{
    public class SLInvoiceExcelMetadataSource : LedgerExcelMetadataSource<SalesInvoiceDTO, SalesInvoiceDetailDTO>
    {
        public SLInvoiceExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService,
            Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        { }

        public override ExcelBasicMetaData GetMetaData()
        {
            // Starts from LedgerGetMetaData, not from base.GetMetaData.
            var metaData = LedgerGetMetaData();
            var metLst = metaData.MetaDataFields;
            metLst.Add<SalesInvoiceDTO>(x => x.PostCode, HeadDetailInd.Header, TradingHeader);
            var revenueRateMetaDataField =
                metLst.Item<SalesInvoiceDetailDTO>(x => x.ProjectAccountingDTO.UnitCost);
            revenueRateMetaDataField.RangeHeading = "Revenue Rate";

            // Company is neither header nor detail and has no display group. It reads from the
            // sage_company browse column and is left out of the mirror download.
            var companyMetaData = metLst.Add<SalesInvoiceBaseDTO>(x => x.Company, HeadDetailInd.None, null, "Sage Company");
            companyMetaData.BrowseColumn = "sage_company";
            companyMetaData.AddMirrorDownload = false;

            return metaData;
        }

        /// <summary>
        /// Header, None and Detail map one to one. Any other PartOf value yields
        /// HeadDetailInd.Error instead of throwing.
        /// </summary>
        private HeadDetailInd GetHeaderDetail(PartOf value)
        {
            switch (value)
            {
                case PartOf.Header:
                    return HeadDetailInd.Header;

                case PartOf.None:
                    return HeadDetailInd.None;

                case PartOf.Detail:
                    return HeadDetailInd.Detail;

                default:
                    return HeadDetailInd.Error;
            }
        }
    }
}
