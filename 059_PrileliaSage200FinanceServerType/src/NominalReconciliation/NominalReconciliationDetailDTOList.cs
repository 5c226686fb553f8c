/*
 * Collection of reconciliation detail rows. The public constructor binds the list to its header
 * DTO, which is how each row later finds that header.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
{
  [CollectionDataContract]
  public class NominalReconciliationDetailDTOList : BusinessListBase<NominalReconciliationDetailDTO>
  {
    #region Constructors
    /// <summary>
    /// Leaves the list without a parent until SetParent is called.
    /// </summary>
    protected NominalReconciliationDetailDTOList()
      : base()
    {
      //Comment : Never instantiate sub-object list of another sub object in here
    }

    public NominalReconciliationDetailDTOList(NominalReconciliationDTO parent)
      :base()
    {
      SetParent(parent);
    }
    #endregion Constructors
  }
}
