/*
 * Flat row for browsing nominal reconciliations. It adds the nominal account, department and cost
 * centre to the session columns it inherits, so one row carries both the session and the account
 * being reconciled. Each property is a plain field-backed value with serialization and display
 * attributes.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
{
  public class NominalReconciliationBrowseDTO : NominalReconciliationSessionBrowseDTO
  {
    #region Fields
    private string _AccountNumber;
    private string _Department;
    private string _CostCentre;
    #endregion Fields

    #region Constructors
    public NominalReconciliationBrowseDTO() : base()
    {
    }
    #endregion Constructors

    #region Properties
    /// <summary>
    /// Only the account column is marked ReadOnly. Department and cost centre carry just a label.
    /// </summary>
    [DataMember()]
    [DTOField("Nominal Account", 8, SpecialProperties.ReadOnly)]
    public string AccountNumber
    {
      get { return _AccountNumber; }
      set { _AccountNumber = value; }
    }

    [DataMember()]
    [DTOField("Nominal Department")]
    public string Department
    {
      get { return _Department; }
      set { _Department = value; }
    }

    [DataMember()]
    [DTOField("Nominal Cost Centre")]
    public string CostCentre
    {
      get { return _CostCentre; }
      set { _CostCentre = value; }
    }
    #endregion Properties
  }
}
