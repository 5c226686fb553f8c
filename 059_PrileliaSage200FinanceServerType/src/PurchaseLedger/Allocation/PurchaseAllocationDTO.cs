/*
 * One trader allocation within a purchase bank allocation, holding the purchase allocation detail
 * lines. The typed PurchaseAllocationDetails list is also returned by the untyped
 * AllocationDetails and by Children. All three views therefore yield the same lazily created list.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation
{
    [DataContract]
    public class PurchaseAllocationDTO : TraderAllocationDTO
    {
        private PurchaseAllocationDetailsList _purchaseAllocationDetails;

        /* Constructors */

        public PurchaseAllocationDTO()
        {
        }

        public override IChildrenList Children
        {
            get { return (IChildrenList)AllocationDetails; }
            set { throw new NotSupportedException(); }
        }

        [DataMember]
        [DTOField("Purchase CashItems", SpecialProperties.List)]
        public PurchaseAllocationDetailsList PurchaseAllocationDetails
        {
            get
            {
                // The lazy path relies on the list constructor to record this object as parent,
                // while the setter calls SetParent itself.
                if (_purchaseAllocationDetails == null) _purchaseAllocationDetails = new PurchaseAllocationDetailsList(this);
                return _purchaseAllocationDetails;
            }
            set
            {
                _purchaseAllocationDetails = value;
                _purchaseAllocationDetails.SetParent(this);
            }
        }

        public override IList AllocationDetails
        {
            get { return PurchaseAllocationDetails; }
            // Assignments through the untyped property are discarded; replace the list through
            // PurchaseAllocationDetails instead.
            set { return; }
        }
    }
}
