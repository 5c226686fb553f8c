/*
 * Serializable collection of bank allocations owned by a PurchaseAllocationBaseDTO. The public
 * constructor sets that object as parent; the protected constructor leaves it unset.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation
{
    [CollectionDataContract]
    public class PurchaseBankAllocationsList : BusinessListBase<PurchaseBankAllocationDTO>
    {
        protected PurchaseBankAllocationsList()
        {
        }

        public PurchaseBankAllocationsList(PurchaseAllocationBaseDTO parent)
        {
            SetParent(parent);
        }
    }
}
