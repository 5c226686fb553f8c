/*
 * Container DTO that owns a list of order payment allocations. The list is created on first read
 * and bound to this object as its parent, and the inherited Children property returns the same
 * list.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
{
  [DataContract]
  public class OrderPaymentAllocationBaseDTO : ExtendedMainBusinessDTO
  {
    #region Fields
    private OrderPaymentAllocationList _orderPaymentAllocationList;
    #endregion Fields
    
    #region Constructors
    public OrderPaymentAllocationBaseDTO() : base()
    {
    }
    #endregion Constructors
      
    #region Properties
    [DataMember()]
    public OrderPaymentAllocationList OrderPaymentAllocationList
    {
      get
      {
        if (_orderPaymentAllocationList == null)
        {
          _orderPaymentAllocationList = new OrderPaymentAllocationList(this);
        }
        return _orderPaymentAllocationList;
      }
      set
      {
        _orderPaymentAllocationList = value;
        _orderPaymentAllocationList.SetParent(this);
      }
    }

    public override IChildrenList Children
    {
      get { return OrderPaymentAllocationList; }
      // Assignments to Children are discarded. Replace the list through
      // OrderPaymentAllocationList, whose setter also re-parents it.
      set { }
    }
    #endregion Properties
  }
}
