/*
 * Row recording an allocation against a nominal transaction. It holds the account, department and
 * cost centre, the transaction ID, the allocated amount, the allocation date and a note. The three
 * account columns are marked ReadOnly in their field metadata. The date, note, ID and amount carry
 * no such flag. No property does more than store its value.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
{
  public class NominalReconciliationTransactionsDTO : ExtendedMainBusinessDTO
  {
    #region Fields
    private string _AccountNumber;
    private string _Department;
    private string _CostCentre;
    private DateTime? _AllocationDate;
    private string _Note;
    /// <summary>
    /// Nullable, so a row not yet tied to a transaction reads as null rather than 0.
    /// </summary>
    private int? _TransactionID;
    private decimal? _allocatedAmount;
    #endregion Fields

    #region Constructors
    public NominalReconciliationTransactionsDTO():base()
    {
    }
    #endregion Constructors

    #region Properties
    [DataMember()]
    [DTOField("Nominal Account", 8, SpecialProperties.ReadOnly)]
    public string AccountNumber
    {
      get { return _AccountNumber; }
      set { _AccountNumber = value; }
    }

    [DataMember()]
    [DTOField("Nominal Department", 3, SpecialProperties.ReadOnly)]
    public string Department
    {
      get { return _Department; }
      set { _Department = value; }
    }

    [DataMember()]
    [DTOField("Nominal Cost Centre", 3, SpecialProperties.ReadOnly)]
    public string CostCentre
    {
      get { return _CostCentre; }
      set { _CostCentre = value; }
    }

    [DataMember()]
    [DTOField("Allocation Date")]
    public DateTime? AllocationDate
    {
      get { return _AllocationDate; }
      set { _AllocationDate = value; }
    }

    [DataMember()]
    [DTOField("Note")]
    public string Note
    {
      get { return _Note; }
      set { _Note = value; }
    }

    [DataMember()]
    [DTOField("TransactionID")]
    public int? TransactionID
    {
      get { return _TransactionID; }
      set { _TransactionID = value; }
    }

    [DataMember()]
    [DTOField("Allocated Amount", 2)]
    public decimal? AllocatedAmount
    {
      get { return _allocatedAmount; }
      set { _allocatedAmount = value; }
    }
    #endregion Properties
  }
}
