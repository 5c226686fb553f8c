/*
 * Serializable list of QuotationItemDTO lines; QuotationDTO creates it through the parent
 * constructor on first access.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
{
    [CollectionDataContract]    
    public class QuotationItemList : BusinessListBase<QuotationItemDTO>
    {
        public QuotationItemList() { }

        public QuotationItemList(QuotationDTO parent)
        {
            SetParent(parent);
        }
    }
}
