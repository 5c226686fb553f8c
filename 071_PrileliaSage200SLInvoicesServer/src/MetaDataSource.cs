/*
 * Supplies metadata for sales invoice base DTOs by passing the request straight to the shared base
 * metadata source.
 */
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;

namespace Prilelia.Sage200.SLInvoices.Server
{
    public class MetaDataSource : Prilelia.Sage200.Finance.Server.Core.MetaDataSourceBase<SalesInvoiceBaseDTO>
    {
        public override MetaDataDefinition GetMetaData()
        {
            return base.GetMetaData();
        }
    }
}
