using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
{
  [CollectionDataContract]
  public class NominalReconciliationDTOList : BusinessListBase<NominalReconciliationDTO>
  {
    #region Constructors
    protected NominalReconciliationDTOList()
      : base()
    {
      //Comment : Never instantiate sub-object list of another sub object in here
    }

    /// <summary>
    /// The parent is typed as NominalReconciliationBaseDTO, not NominalReconciliationDTO. Each
    /// session in the list points back to that base object.
    /// </summary>
    public NominalReconciliationDTOList(NominalReconciliationBaseDTO parent)
      :base()
    {
      SetParent(parent);
    }
    #endregion Constructors
  }
}
