/*
 * Serializable list of base SalesOrderItemDTO lines, which the second constructor ties to a
 * SalesOrderDTO owner.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
{
    [CollectionDataContract]
    public class SalesOrderItemList : BusinessListBase<SalesOrderItemDTO>
    {
        public SalesOrderItemList() { }

        public SalesOrderItemList(SalesOrderDTO parent)
        {
            SetParent(parent);
        }
    }
}
