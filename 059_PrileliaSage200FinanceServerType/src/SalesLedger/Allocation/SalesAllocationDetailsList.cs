/*
 * Typed list of sales allocation detail lines. Unlike its sibling lists, it accepts any
 * IEditableBusinessObject as parent, so it is not bound to one owner type.
 */
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Core;

using System.Runtime.Serialization;   
 
namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
{
    [CollectionDataContract] 
    public class SalesAllocationDetailsList : BusinessListBase<SalesAllocationDetailDTO>
    {
        #region Constructors

        protected SalesAllocationDetailsList()
        {}

        public SalesAllocationDetailsList(IEditableBusinessObject parent)
		{
			SetParent(parent);

        }
        #endregion

    }
}
