/*
 * Typed collections for the two purchase-order roots. The parent-taking constructors attach the
 * list to its root DTO, while the parameterless ones leave the parent unset.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseOrder
{
    [CollectionDataContract]
    public class PurchaseOrderList : BusinessListBase<Header.PurchaseOrderDTO>
    {
        public PurchaseOrderList()
        { }

		public PurchaseOrderList(PurchaseOrderBaseDTO parent)
		{
			SetParent(parent);
		}
    }

    [CollectionDataContract]
    public class POReturnsList : BusinessListBase<Header.POReturnDTO>
    {
        public POReturnsList()
        { }

		public POReturnsList(POReturnBaseDTO parent)
		{
			SetParent(parent);
		}
    }
}
