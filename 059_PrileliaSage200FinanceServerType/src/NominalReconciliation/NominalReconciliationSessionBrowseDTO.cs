/*
 * Flat browse row describing a reconciliation session: its number, narrative, creator and creation
 * time. Each is a plain field-backed property with serialization and display labels.
 * NominalReconciliationBrowseDTO derives from it to add the account columns.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
{
  public class NominalReconciliationSessionBrowseDTO
  {
    #region Fields
    /// <summary>
    /// Stored as long, whereas the reconciliation header holds the session as short.
    /// </summary>
    private long _SessionID;
    private string _SessionNarrative;
    private string _User;
    /// <summary>
    /// Nullable, so a session with no recorded creation time reads as null.
    /// </summary>
    private DateTime? _DateCreated;
    #endregion Fields
    
    #region Constructors
    public NominalReconciliationSessionBrowseDTO()
    {
    }
    #endregion Constructors
      
    #region Properties
    [DataMember()]
    [DTOField("Session")]
    public long SessionID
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
