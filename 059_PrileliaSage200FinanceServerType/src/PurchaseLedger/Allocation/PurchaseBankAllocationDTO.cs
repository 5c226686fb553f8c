/*
 * Middle level of the purchase allocation tree: one bank allocation that owns a list of trader
 * allocations. TraderAllocationList, Children and CashItems all return that same list. It is
 * created on first read.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation
{

    [DataContract]
    public class PurchaseBankAllocationDTO : BankAllocationBaseDTO
    {
        private PurchaseAllocationList _traderAllocationList;

        /* Constructors */

        public PurchaseBankAllocationDTO()
        {
        }

        /* Properties */

        [DataMember]
        [DTOField("Purchase Bank CashItems", SpecialProperties.List)]
        public PurchaseAllocationList TraderAllocationList
        {
            get
            {
                if (_traderAllocationList == null)
                {
                    _traderAllocationList = new PurchaseAllocationList(this);
                    _traderAllocationList.SetParent(this);
                }
                return _traderAllocationList;
            }
            set
            {
                // The value must not be null, because SetParent is called on it immediately to
                // attach the new list to this allocation.
                _traderAllocationList = value;
                _traderAllocationList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get { return TraderAllocationList; }
            set { throw new NotSupportedException(); }
        }

        public override IExtendableBindingList CashItems
        {
            // CashItems has no setter here, so the list can be replaced only through
            // TraderAllocationList.
            get { return TraderAllocationList; }
        }
    }
}
