using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.PLInvoice.Browse;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.PLInvoice
{
    /// <summary>
    /// The purchase invoice lookups: the ledger's line lookups and the supplier browse.
    /// </summary>
    public interface IPLInvoiceAddBrowseObjectsParams : ILedgerAddBrowseObjectsParams<PLInvoiceDetailDTO>
    {
        PLInvoiceSupplierBrowse PlInvoiceSupplierBrowse { get; }
    }
}
