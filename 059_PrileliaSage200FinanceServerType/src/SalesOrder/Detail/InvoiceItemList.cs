/*
 * Serializable list of InvoiceItemDTO lines whose second constructor binds the list to its owning
 * InvoiceDTO.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
{
    [CollectionDataContract]
    public class InvoiceItemList : BusinessListBase<InvoiceItemDTO>
    {
        public InvoiceItemList() { }

        public InvoiceItemList(InvoiceDTO parent)
        {
            SetParent(parent);
        }
    }
}
