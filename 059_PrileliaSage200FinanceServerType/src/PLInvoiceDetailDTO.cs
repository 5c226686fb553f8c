/*
 * Detail line of a purchase invoice; the owning invoice is read from and written to the parent of
 * the list that holds the line.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class PLInvoiceDetailDTO : LedgerDetailDTO
    {
        public PLInvoiceDetailDTO()
        {
        }

        [DTOField("PL Invoice", SpecialProperties.Parent | SpecialProperties.NotPersisted)]
        public PLInvoiceDTO PLInvoiceDTO
        {
            // The cast fails if the list's parent is some other type.
            get { return (PLInvoiceDTO)ParentList.Parent; }
            set { ParentList.SetParent(value); }
        }
    }
}
