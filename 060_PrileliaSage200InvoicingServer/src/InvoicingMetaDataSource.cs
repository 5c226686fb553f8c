/*
 * Supplies metadata for invoice DTOs entirely through the inherited base, adding no members of its
 * own.
 */
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;

namespace Prilelia.Sage200.Invoicing.Server
{
    public class InvoicingMetaDataSource : MetaDataSourceBase<InvoiceBaseDTO>
    {
    }
}
