/*
 * Serializable collection of invoices. The public constructor binds the list to a PLInvoiceBaseDTO
 * parent when it is created.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [CollectionDataContract]
    public class PLInvoiceList : BusinessListBase<PLInvoiceDTO>
    {
        protected PLInvoiceList()
        {
        }

        public PLInvoiceList(PLInvoiceBaseDTO parent)
        {
            SetParent(parent);
        }
    }
}
