/*
 * Serializable collection of trader allocations belonging to one PurchaseBankAllocationDTO, which
 * the public constructor sets as the list's parent.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation
{

    [CollectionDataContract]
    public class PurchaseAllocationList : BusinessListBase<PurchaseAllocationDTO>
    {
        protected PurchaseAllocationList()
        {
        }

        public PurchaseAllocationList(PurchaseBankAllocationDTO parent)
        {
            SetParent(parent);
        }
    }
}
