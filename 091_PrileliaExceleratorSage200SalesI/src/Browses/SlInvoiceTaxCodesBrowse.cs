/*
 * Tax code browse for sales invoice detail lines; all its behaviour comes from the generic sales
 * tax codes base, typed to the detail DTO.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;

namespace Prilelia.Excelerator.Sage200.SalesInvoice.Browses
{
    public class SLInvoiceTaxCodesBrowse : SalesTaxCodesBrowseGeneric<SalesInvoiceDetailDTO>
    {
        public SLInvoiceTaxCodesBrowse(IBrowseServiceParams aggregate) : base(aggregate)
        {
        }
    }
}
