/*
 * Root of a purchase allocation tree: it holds a list of bank allocations, and each of those owns
 * its own trader allocations. The list is created lazily. It is given this object as its parent
 * whenever it is created or replaced.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation
{

    [DataContract]
    public class PurchaseAllocationBaseDTO : ExtendedMainBusinessDTO
    {
        private PurchaseBankAllocationsList _bankAllocationList;

        /* Constructors */

        public PurchaseAllocationBaseDTO()
        {
        }

        /* Properties */

        [DataMember]
        [DTOField("Purchase CashItems", SpecialProperties.List)]
        public PurchaseBankAllocationsList BankAllocationList
        {
            get
            {
                if (_bankAllocationList == null)
                {
                    _bankAllocationList = new PurchaseBankAllocationsList(this);
                    _bankAllocationList.SetParent(this);
                }
                return _bankAllocationList;
            }
            set
            {
                // The value must not be null, because SetParent is called on it on the next line.
                _bankAllocationList = value;
                _bankAllocationList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get { return BankAllocationList; }
            // Children can only be read here; the setter always throws, so the tree changes only
            // through BankAllocationList.
            set { throw new NotSupportedException(); }
        }
    }
}
