/*
 * Header of one nominal reconciliation: the account, department and cost centre, the session with
 * its narrative and date, the creator and creation time, plus the list of detail rows it owns. The
 * item list is created on first read and bound to this header. The inherited Children property
 * returns that same list, so the header and its rows move together as one graph. Detail rows find
 * their header only through their list's parent, so the list must stay parented here.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
{
  [DataContract]
  public class NominalReconciliationDTO : ExtendedMainBusinessDTO
  {
    #region Fields
    private string _AccountReference;
    private string _Department;
    private string _CostCentre;
    /// <summary>
    /// Held as short here, while the session browse row stores SessionID as long.
    /// </summary>
    private short _SessionID;
    private string _SessionNarrative;
    private DateTime? _ASDate;
    private NominalReconciliationDetailDTOList _nominalReconciliationItemList;
    private int? _NominalReconciliationNumber;
    private string _User;
    private DateTime? _DateCreated;
    #endregion Fields

    #region Constructors
    public NominalReconciliationDTO()
      : base()
    {
    }
    #endregion Constructors

    #region Properties
    [DataMember()]
    [DTOField("Nominal Account", 8)]
    public string AccountReference
    {
      get { return _AccountReference; }
      set { _AccountReference = value; }
    }

    [DataMember()]
    [DTOField("Nominal Department", 3)]
    public string Department
    {
      get { return _Department; }
      set { _Department = value; }
    }

    [DataMember()]
    [DTOField("Nominal Cost Centre", 3)]
    public string CostCentre
    {
      get { return _CostCentre; }
      set { _CostCentre = value; }
    }

    [DataMember()]
    [DTOField("Session")]
    public short SessionID
    {
      get { return _SessionID; }
      set { _SessionID = value; }
    }

    [DataMember()]
    [DTOField("Narrative")]
    public string SessionNarrative
    {
      get { return _SessionNarrative; }
      set { _SessionNarrative = value; }
    }

    [DataMember()]
    [DTOField("Date")]
    public DateTime? ASDate
    {
      get { return _ASDate; }
      set { _ASDate = value; }
    }

    [DataMember()]
    [DTOField("Nominal Reconciliation Items", SpecialProperties.Children)]
    public NominalReconciliationDetailDTOList NominalReconciliationItemList
    {
      // Lazy creation means reading the list never returns null unless null was assigned. A newly
      // created list is parented to this header when it is constructed.
      get
      {
        if (_nominalReconciliationItemList == null)
        {
          _nominalReconciliationItemList = new NominalReconciliationDetailDTOList(this);
        }
        return _nominalReconciliationItemList;
      }
      // An assigned list is re-parented to this header, so each row's NominalReconciliationDTO
      // property then returns this object rather than a previous owner.
      set
      {
        _nominalReconciliationItemList = value;
        _nominalReconciliationItemList.SetParent(this);
      }
    }

    public override IChildrenList Children
    {
      get
      {
        return this.NominalReconciliationItemList;
      }
      // Children cannot be replaced directly because this setter always throws. Assign
      // NominalReconciliationItemList instead.
      set
      {
        throw new System.NotSupportedException();
      }
    }

    /// <summary>
    /// Serialized, but it has no DTOField attribute, so it carries no field label.
    /// </summary>
    [DataMember()]
    public int? NominalReconciliationNumber
    {
      get { return _NominalReconciliationNumber; }
      set { _NominalReconciliationNumber = value; }
    }

    [DataMember()]
    [DTOField("Created By")]
    public string User
    {
      get { return _User; }
      set { _User = value; }
    }

    [DataMember()]
    [DTOField("Created On")]
    public DateTime? DateCreated
    {
      get { return _DateCreated; }
      set { _DateCreated = value; }
    }
    #endregion Properties
  }
}
