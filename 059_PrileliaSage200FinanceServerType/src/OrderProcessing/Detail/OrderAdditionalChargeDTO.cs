/*
 * Abstract order line that adds a stock or additional charge code to the free-text line fields it
 * inherits. It must be subclassed before it can be used.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
  [DataContract]
  public abstract class OrderAdditionalChargeDTO : OrderFreeTextDTO
  {
    #region Field
    private string _Code;
    #endregion Field

    #region Constructors
    protected OrderAdditionalChargeDTO():base()
    {
    }
    #endregion Constructors

    #region Properties
    [DataMember()]
    [DTOField("Stock or Additional Charges Code", 30)]
    public string Code
    {
      get { return _Code; }
      set { _Code = value; }
    }
    #endregion Properties
  }
}
