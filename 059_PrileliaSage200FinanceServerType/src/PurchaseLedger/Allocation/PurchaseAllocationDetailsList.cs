/*
 * Serializable collection of purchase allocation detail lines. The public constructor makes the
 * given PurchaseAllocationDTO the list's parent, while the protected one leaves the parent unset.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation
{
    [CollectionDataContract]
    public class PurchaseAllocationDetailsList : BusinessListBase<PurchaseAllocationDetailDTO>
    {
        protected PurchaseAllocationDetailsList()
        {
        }

        public PurchaseAllocationDetailsList(PurchaseAllocationDTO parent)
        {
            SetParent(parent);
        }
    }
}
