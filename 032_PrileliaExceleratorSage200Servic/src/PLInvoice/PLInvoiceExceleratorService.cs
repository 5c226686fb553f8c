/*
 * Adapts the generic ledger spreadsheet service to purchase invoices. It reports the PLInvoice
 * module type and, when a header row is written, adds two purchase-only flags. Each flag is
 * converted to a Y/N value with DTOBaseUtils.ConvertToYN and written into the row given by
 * rowIndex.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.Ledger;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.PLInvoice
{
    public class PLInvoiceExceleratorService : LedgerExceleratorService<PLInvoiceDTO, PLInvoiceDetailDTO, PLInvoiceBaseDTO>
    {
        public PLInvoiceExceleratorService(IExceleratorServicesBaseParams servicesBaseParams)
            : base(servicesBaseParams)
        {

        }

        protected override ModuleTypeEnum ModuleType => ModuleTypeEnum.PLInvoice;

        protected override void PopulateHeaderExtraDetails(int rowIndex, PLInvoiceDTO header)
        {
            SpreadsheetIOAPI.PutValue<PLInvoiceDTO>(rowIndex, x => x.RequireAuthorisation, DTOBaseUtils.ConvertToYN(header.RequireAuthorisation));
            SpreadsheetIOAPI.PutValue<PLInvoiceDTO>(rowIndex, x => x.IsVATAdjustmentDocumentExpected, DTOBaseUtils.ConvertToYN(header.IsVATAdjustmentDocumentExpected));
        }
    }
}
