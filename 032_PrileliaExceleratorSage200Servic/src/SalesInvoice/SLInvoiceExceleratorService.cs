/*
 * Specialises the ledger Excelerator service for sales invoices. It reports the SLInvoice module
 * type and supplies an empty header hook, so no extra header details are filled in for any row.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.Ledger;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;

namespace Prilelia.Excelerator.Sage200.Services.SalesInvoice
{
    public class SLInvoiceExceleratorService : LedgerExceleratorService<SalesInvoiceDTO, SalesInvoiceDetailDTO, SalesInvoiceBaseDTO>
    {
        public SLInvoiceExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(
            servicesBaseParams)
        {
        }

        protected override ModuleTypeEnum ModuleType { get; } = ModuleTypeEnum.SLInvoice;

        protected override void PopulateHeaderExtraDetails(int rowIndex, SalesInvoiceDTO header)
        {
        }
    }
}
