/*
 * A single purchase-ledger allocation detail line. It adds to the shared allocation detail a
 * nullable flag saying whether a VAT adjustment document is expected.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation
{
    [DataContract]
    public class PurchaseAllocationDetailDTO : AllocationDetailDTO
    {
        private bool? _IsVATAdjustmentDocumentExpected;

        /* Constructors */

        public PurchaseAllocationDetailDTO()
        {
        }

        /* Properties */

        [DataMember]
        [DTOField("Purchase CashItems")]
        public bool? IsVATAdjustmentDocumentExpected
        {
            // Null means the flag has not been set, which is distinct from false.
            get { return _IsVATAdjustmentDocumentExpected; }
            set { _IsVATAdjustmentDocumentExpected = value; }
        }
    }
}
