/*
 * Collection of order payment allocations. The public constructor parents it to its
 * OrderPaymentAllocationBaseDTO container, and the protected constructor leaves it unparented.
 */
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
{
  public class OrderPaymentAllocationList : BusinessListBase<OrderPaymentAllocationDTO>
  {

    #region Constructors
    protected OrderPaymentAllocationList()
      : base()
    {
    }

    public OrderPaymentAllocationList(OrderPaymentAllocationBaseDTO parent)
      : base()
    {
      SetParent(parent);
    }
    #endregion Constructors
  }
}
