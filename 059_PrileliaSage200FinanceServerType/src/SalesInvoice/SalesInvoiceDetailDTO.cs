/*
 * Sales invoice line that finds its invoice through the list containing it.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.SalesInvoice
{
    [DataContract(IsReference = true)]
    public class SalesInvoiceDetailDTO : LedgerDetailDTO
    {	
        public SalesInvoiceDetailDTO() : base()
        { }

        [DTOField("SalesInvoice",SpecialProperties.Hidden)]
        public SalesInvoiceDTO SalesOrderDTO
        {
            get { return (SalesInvoiceDTO) base.ParentList.Parent; }
            // Setting re-parents the whole containing list, so every sibling line moves to the new
            // invoice too.
            set { base.ParentList.SetParent(value); }
        }
    }
}
