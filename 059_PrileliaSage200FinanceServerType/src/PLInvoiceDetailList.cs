/*
 * Serializable collection of invoice detail lines. The public constructor makes the given invoice
 * the list's parent, and the protected one leaves the parent unset.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [CollectionDataContract]
    public class PLInvoiceDetailList : BusinessListBase<PLInvoiceDetailDTO>
    {
        protected PLInvoiceDetailList()
        {
        }

        public PLInvoiceDetailList(PLInvoiceDTO parent)
        {
            SetParent(parent);
        }
    }
}
