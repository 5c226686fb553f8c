/*
 * Root of a sales allocation tree. It owns a SalesBankAllocationsList of bank allocations, and
 * each of those holds trader allocations with their detail lines. The list is created on first
 * read and exposed as Children.
 */
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
{
    [DataContract] 
    public class SalesAllocationBaseDTO : ExtendedMainBusinessDTO 
    {
		public SalesAllocationBaseDTO()
		{ }

        #region Properties

        // Cash Accounts linked List		
		[DataMember]
		[DTOField("CashItems", SpecialProperties.Link)]
		public SalesBankAllocationsList TraderAllocationList
		{
			get
			{
				if (_bankAllocationList == null)
				{
					_bankAllocationList = new SalesBankAllocationsList(this);
				    _bankAllocationList.SetParent(this);
				}
				return _bankAllocationList;
			}
			set
			{
				// Assigned lists are re-parented to this root. Null is not accepted, because
				// SetParent runs on the value at once.
				_bankAllocationList = value;
                _bankAllocationList.SetParent(this);
			}
		}
		private SalesBankAllocationsList _bankAllocationList;

        #endregion

        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            get { return TraderAllocationList; }
            set { throw new NotImplementedException(); }
        }
        
    }
}
