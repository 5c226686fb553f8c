/*
 * One line of a nominal reconciliation: a ledger transaction with its reference, date, narrative,
 * source, debit or credit, and the amounts allocated and still outstanding. Rows live in a
 * NominalReconciliationDetailDTOList, and the header is reached only through that list's parent. A
 * non-zero debit clears the credit, but a credit does not clear the debit.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
{
  public class NominalReconciliationDetailDTO : ExtendedMainBusinessDTO
  {
    #region Fields
    private string _Reference;
    private DateTime? _NominalReconciliationDate;
    private int? _TransactionID;
    private string _Note;
    private string _TransNarrative;
    private DateTime? _TransDate;
    private string _Source;
    private decimal? _debitAmount;
    private decimal? _creditAmount;
    private decimal? _allocatedAmount;
    /// <summary>
    /// Non-nullable, so an unset outstanding amount reads as 0 rather than null.
    /// </summary>
    private decimal _OutstandingAmount;
    private string _Narrative;
    private DateTime? _InstrumentDate;
    #endregion Fields

    #region Constructors
    public NominalReconciliationDetailDTO():base()
    {
    }
    #endregion Constructors

    #region Properties
    [DataMember()]
    [DTOField("Reference")]
    public string Reference
    {
      get { return _Reference; }
      set { _Reference = value; }
    }

    [DataMember()]
    [DTOField("Nominal Reconciliation Date")]
    public DateTime? NominalReconciliationDate
    {
      get { return _NominalReconciliationDate; }
      set { _NominalReconciliationDate = value; }
    }

    [DataMember()]
    [DTOField("TransactionID")]
    public int? TransactionID
    {
      get { return _TransactionID; }
      set { _TransactionID = value; }
    }

    [DataMember()]
    [DTOField("Note")]
    public string Note
    {
      get { return _Note; }
      set { _Note = value; }
    }

    [DataMember()]
    [DTOField("Narrative")]
    public string TransNarrative
    {
      get { return _TransNarrative; }
      set { _TransNarrative = value; }
    }

    [DataMember()]
    [DTOField("Date")]
    public DateTime? TransDate
    {
      get { return _TransDate; }
      set { _TransDate = value; }
    }

    [DataMember()]
    [DTOField("Source")]
    public string Source
    {
      get { return _Source; }
      set { _Source = value; }
    }

    [DataMember()]
    [DTOField("Debit", 2, SpecialProperties.ReadOnly)]
    public decimal? Debit
    {
      get { return _debitAmount; }
      // A debit that is present and non-zero zeroes the credit before it is stored. For example,
      // Credit 50 followed by Debit 20 leaves Credit 0 and Debit 20. Setting Debit to 0 or null
      // leaves Credit untouched.
      set 
      {
        if (value.HasValue && value != 0)
        {
          _creditAmount = 0;
        }
        _debitAmount = value;
      }
    }

    /// <summary>
    /// This setter leaves Debit alone, so the order of assignment decides the result. Setting
    /// Credit and then a non-zero Debit loses the credit; setting Debit and then Credit keeps both.
    /// </summary>
    [DataMember()]
    [DTOField("Credit", 2, SpecialProperties.ReadOnly)]
    public decimal? Credit
    {
      get { return _creditAmount; }
      set { _creditAmount = value; }
    }

    [DataMember()]
    [DTOField("Allocated Amount", 2)]
    public decimal? AllocatedAmount
    {
      get { return _allocatedAmount; }
      set { _allocatedAmount = value; }
    }

    [DataMember()]
    [DTOField("Outstanding Amount", 2)]
    public decimal OutstandingAmount
    {
      get { return _OutstandingAmount; }
      set { _OutstandingAmount = value; }
    }
    #endregion Properties

    #region Extension Properties
    /// <summary>
    /// Finds the owning header by casting the parent of the containing list. The row must therefore
    /// sit in a list whose parent is a NominalReconciliationDTO. The setter re-parents that whole
    /// list, which moves every sibling row with it.
    /// </summary>
    public NominalReconciliationDTO NominalReconciliationDTO
    {
      get { return (NominalReconciliationDTO)ParentList.Parent; }
      set { ParentList.SetParent(value); }
    }
    #endregion Extension Properties

    #region Import Properties
    /// <summary>
    /// These import fields share the Narrative and Date labels with TransNarrative and TransDate
    /// but are stored separately.
    /// </summary>
    [DataMember()]
    [DTOField("Narrative")]
    public string Narrative
    {
      get { return _Narrative; }
      set { _Narrative = value; }
    }

    [DataMember()]
    [DTOField("Date")]
    public DateTime? InstrumentDate
    {
      get { return _InstrumentDate; }
      set { _InstrumentDate = value; }
    }
    #endregion Import Properties
  }
}
