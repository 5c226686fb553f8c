/*
 * Supplies the metadata definition for purchase-ledger invoice DTOs by deferring entirely to the
 * generic base source typed on PLInvoiceBaseDTO.
 */
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.PLInvoice.Server
{
    public class MetaDataSource : MetaDataSourceBase<PLInvoiceBaseDTO>
    {
        public override MetaDataDefinition GetMetaData()
        {
            return base.GetMetaData();
        }
    }
}
