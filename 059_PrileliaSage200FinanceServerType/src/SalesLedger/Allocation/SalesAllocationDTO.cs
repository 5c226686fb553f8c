/*
 * Sales trader allocation carrying a lazily created list of allocation detail lines. The list is
 * exposed three ways: as SalesAllocationDetails, as the base class's untyped AllocationDetails,
 * and as Children. All three reach the same list instance.
 */
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
{
    [DataContract] 
    public class SalesAllocationDTO : LedgerInvoice.Allocation.TraderAllocationDTO 
    {
		public SalesAllocationDTO()
		{ }

        #region Properties
        [DataMember]
        [DTOField("Allocation Details",SpecialProperties.Link)]
        public SalesAllocationDetailsList SalesAllocationDetails
        {
            get
            {
                if (_salesAllocationDetails == null)
                {
                    // The new list is parented to this allocation by its constructor.
                    _salesAllocationDetails = new SalesAllocationDetailsList(this);
                    
                }
                return _salesAllocationDetails;
            }
            set
            {
                _salesAllocationDetails = value;
                _salesAllocationDetails.SetParent(this);
            }
        }
        private SalesAllocationDetailsList _salesAllocationDetails;
        #endregion Properties

        #region Child Links
        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            // Goes through AllocationDetails and casts. This works because that property returns
            // the SalesAllocationDetailsList, a business list like those returned as IChildrenList
            // elsewhere.
            get { return (Prilelia.DTO.Base.Core.IChildrenList)AllocationDetails; }
            set { throw new NotImplementedException(); }
        }

        public override System.Collections.IList AllocationDetails
        {
            get { return SalesAllocationDetails; }
            set {}
        }
        #endregion Child Links
    }
}
