/*
 * Sales bank allocation, the middle tier between SalesAllocationBaseDTO and the trader
 * allocations. Its single lazily created SalesAllocationList is returned by TraderAllocationList,
 * Children and the base class's CashItems, so all three reach one instance.
 */
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
{
    [DataContract]
    public class SalesBankAllocationDTO : LedgerInvoice.Allocation.BankAllocationBaseDTO 
    {
		public SalesBankAllocationDTO()
		{ }

		#region Property

		// Trader Transaction linked List		
		[DataMember]
		[DTOField("CashItems", SpecialProperties.Link)]
		public SalesAllocationList TraderAllocationList
		{
			get
			{
				if (_traderAllocationList == null)
				{
					_traderAllocationList = new SalesAllocationList(this);
                    _traderAllocationList.SetParent(this);
				}
				return _traderAllocationList;
			}
			set
			{
				// Assignment re-parents the list to this allocation and needs a non-null value,
				// since SetParent is called on it directly.
				_traderAllocationList = value;
                _traderAllocationList.SetParent(this);
			}
		}
		private SalesAllocationList _traderAllocationList;

		#endregion Property

        #region Child Links
        public override IChildrenList Children
        {
            get { return TraderAllocationList; }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Returns the same list as TraderAllocationList, so edits made through CashItems change
        /// the trader allocations.
        /// </summary>
        public override IExtendableBindingList CashItems
        {
            get
            {
                return TraderAllocationList;
            }
        }
        #endregion Child Links
    }
}
