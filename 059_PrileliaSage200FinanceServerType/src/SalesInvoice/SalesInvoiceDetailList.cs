/*
 * Typed list of sales invoice lines, tied to its invoice by the public constructor. The protected
 * constructor is open only to subclasses.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesInvoice
{
    [CollectionDataContract]
    public class SalesInvoiceDetailList : BusinessListBase<SalesInvoiceDetailDTO>
    {
        protected SalesInvoiceDetailList()
        { }

        public SalesInvoiceDetailList(SalesInvoiceDTO parent)
        {
            SetParent(parent);
        }
    }
}
