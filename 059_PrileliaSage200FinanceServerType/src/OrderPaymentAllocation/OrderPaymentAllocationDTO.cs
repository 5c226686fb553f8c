/*
 * One payment to allocate against a sales order document: the document numbers, amount received,
 * payment method and reference, bank code, allocation method and order status. Members marked
 * DataMember are carried across serialization. The default bank code, the sales allocation DTO and
 * the sales order DTO have no DataMember attribute, so under the DataContract they are not
 * serialized and exist only on the side that sets them. Entries are held in an
 * OrderPaymentAllocationList under an OrderPaymentAllocationBaseDTO.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
{
  [DataContract]
  public class OrderPaymentAllocationDTO : ExtendedMainBusinessDTO
  {
    #region Fields

    private string _DocumentNo;
    /// <summary>
    /// Nullable, so a payment that has not been recorded reads as null rather than 0.
    /// </summary>
    private decimal? _PaymentReceived;
    private string _SOPInvoiceDocumentNo;
    private string _PaymentMethod;
    private string _PaymentReference;
    /// <summary>
    /// An enum value type, so an unset allocation method holds the enum's zero value.
    /// </summary>
    private EnumAllocationMethodToUse _AllocationMethod;
    private string _BankCode;
    private string _PaymentMethodDefaultBankCode;
    private SalesAllocationBaseDTO _AllocationBaseDTO;
    private SalesOrderDTO _SalesOrderDto;
    /// <summary>
    /// Serialized with the payment, unlike the SalesOrderDto field beside it.
    /// </summary>
    private OrderStatus _OrderStatus;

    #endregion

    #region Constructors

    public OrderPaymentAllocationDTO() : base()
    {
      
    }

    #endregion

    #region Properties

    [DataMember()]
    public string DocumentNo
    {
      get { return _DocumentNo; }
      set { _DocumentNo = value; }
    }

    [DataMember()]
    public decimal? PaymentReceived
    {
      get { return _PaymentReceived; }
      set { _PaymentReceived = value; }
    }

    [DataMember()]
    public string SOPInvoiceDocumentNo
    {
      get { return _SOPInvoiceDocumentNo; }
      set { _SOPInvoiceDocumentNo = value; }
    }

    [DataMember()]
    public string PaymentMethod
    {
      get { return _PaymentMethod; }
      set { _PaymentMethod = value; }
    }

    [DataMember()]
    public string PaymentReference
    {
      get { return _PaymentReference; }
      set { _PaymentReference = value; }
    }

    [DataMember()]
    public EnumAllocationMethodToUse AllocationMethod
    {
      get { return _AllocationMethod; }
      set { _AllocationMethod = value; }
    }

    [DataMember()]
    public string BankCode
    {
      get { return _BankCode; }
      set { _BankCode = value; }
    }

    public string PaymentMethodDefaultBankCode
    {
      get { return _PaymentMethodDefaultBankCode; }
      set { _PaymentMethodDefaultBankCode = value; }
    }

    public SalesAllocationBaseDTO AllocationBaseDTO
    {
      get { return _AllocationBaseDTO; }
      set { _AllocationBaseDTO = value; }
    }

    public SalesOrderDTO SalesOrderDto
    {
      get { return _SalesOrderDto; }
      set { _SalesOrderDto = value; }
    }

    [DataMember()]
    public OrderStatus OrderStatus
    {
      get { return _OrderStatus; }
      set { _OrderStatus = value;}
    }

    #endregion
  }
}
