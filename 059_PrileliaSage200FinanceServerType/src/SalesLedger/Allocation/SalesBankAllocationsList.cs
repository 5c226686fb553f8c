/*
 * Typed list of sales bank allocations. The constructor taking a SalesAllocationBaseDTO attaches
 * the list to that root; the other leaves it without a parent.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
{
    [CollectionDataContract]
    public class SalesBankAllocationsList : BusinessListBase<SalesBankAllocationDTO>
    {
        public SalesBankAllocationsList()
        {
        }

        public SalesBankAllocationsList(SalesAllocationBaseDTO parent)
        {
            SetParent(parent);
        }
    }
}
