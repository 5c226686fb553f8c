/*
 * Serializable list of ReturnItemDTO lines, parented to the ReturnDTO that creates it on first
 * access.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
{
    [CollectionDataContract]
    public class ReturnItemList : BusinessListBase<ReturnItemDTO>
    {
        public ReturnItemList() { }

        public ReturnItemList(ReturnDTO parent)
        {
            SetParent(parent);
        }
    }
}
