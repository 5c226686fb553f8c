/*
 * Typed list of sales invoices. The only public constructor ties the list to its
 * SalesInvoiceBaseDTO.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesInvoice
{
    [CollectionDataContract]
    public class SalesInvoiceList : BusinessListBase<SalesInvoiceDTO>
    {
        protected SalesInvoiceList()
        { }

        public SalesInvoiceList(SalesInvoiceBaseDTO parent)
        {
            SetParent(parent);
        }
    }
}
