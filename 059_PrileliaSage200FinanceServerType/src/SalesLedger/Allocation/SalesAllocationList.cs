/*
 * Typed list of sales trader allocations. It is parented by a SalesBankAllocationDTO when built
 * through the second constructor; the parameterless one leaves the parent unset.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
{
    [CollectionDataContract] 
    public class SalesAllocationList : BusinessListBase<SalesAllocationDTO>
    {
        #region Constructors

        public SalesAllocationList()
        {}

		public SalesAllocationList(SalesBankAllocationDTO parent)
		{
			SetParent(parent);
		}
        #endregion
    }
}
