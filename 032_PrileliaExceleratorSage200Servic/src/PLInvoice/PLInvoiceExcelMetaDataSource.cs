/*
 * Builds the spreadsheet field metadata for purchase invoices by starting from the shared ledger
 * metadata and then adding or adjusting purchase-specific fields. GetMetaData takes the base
 * layout from LedgerGetMetaData and adds header fields for authorisation, postcode and account
 * currency. It adds a VAT adjustment field only when the version function reports a value above
 * 17, and adjusts the project-accounting detail fields. Every change goes through the returned
 * object's MetaDataFields collection, so the caller gets the base layout plus these additions.
 */
using System;
using Prilelia.Excelerator.Sage200.Services.Ledger;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.PLInvoice
{
    public class PLInvoiceExcelMetaDataSource : LedgerExcelMetadataSource<PLInvoiceDTO, PLInvoiceDetailDTO>
    {
        public PLInvoiceExcelMetaDataSource(IOptionsConfigurationService optionsConfigurationService,
                                            Func<Int32> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        public override ExcelBasicMetaData GetMetaData()
        {
            var metadata = LedgerGetMetaData();

            var fields = metadata.MetaDataFields;
            
            var requiresAuthorisationField = fields.Add<PLInvoiceDTO>(x => x.RequireAuthorisation, HeadDetailInd.Header,
                                                                      TradingHeader);
            requiresAuthorisationField.Tooltip =
                "Use Authorisation in the Purchase Ledger settings." + Environment.NewLine +
                "Invoice will be posted as unauthorised";

            var addressField = fields.Add<PLInvoiceDTO>(x => x.PostCode, HeadDetailInd.Header, TradingHeader);
            addressField.Tooltip = "Supplier's address postcode";

            // The version function is invoked on each call: a reported 18 adds the VAT adjustment
            // field, while 17 or lower leaves it out.
            if (_versionFunc.Invoke() > 17)
            {
                fields.Add<PLInvoiceDTO>(x => x.IsVATAdjustmentDocumentExpected, HeadDetailInd.Header, TradingHeader);
            }

            // Item looks up the existing unit cost field rather than adding one, and only relabels
            // its column heading.
            fields.Item<PLInvoiceDetailDTO>(x => x.ProjectAccountingDTO.UnitCost).RangeHeading = "Cost Rate";
            fields.Add<PLInvoiceDetailDTO>(x => x.ProjectAccountingDTO.ValueToBill, HeadDetailInd.Detail,
                                           ProjectAnalysisDetails, "Value To Bill");

            var accountCurrencyField = fields.Add<PLInvoiceDTO>(x => x.AccountCurrency, HeadDetailInd.Header,
                                                                TradingHeader);
            accountCurrencyField.SpecialProperties = ExcelSpecialProperties.DropDownList;

            // Company is declared on the base invoice DTO, spans header and detail with no group,
            // and maps to the sage_company browse column without a mirror download.
            var mwField = fields.Add<PLInvoiceBaseDTO>(x => x.Company, HeadDetailInd.Both, null, "Sage Company");
            mwField.BrowseColumn = "sage_company";
            mwField.AddMirrorDownload = false;

            return metadata;
        }
    }
}
