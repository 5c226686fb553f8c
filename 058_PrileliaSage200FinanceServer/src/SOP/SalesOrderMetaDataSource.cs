/*
 * Exposes sales order metadata by setting the base class's type argument to SalesOrderBaseDTO and
 * adding nothing else.
 */
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;

namespace Prilelia.Sage200.Finance.Server.SOP
{
    public class SalesOrderMetaDataSource : MetaDataSourceBase<SalesOrderBaseDTO>
    {
    }
}
