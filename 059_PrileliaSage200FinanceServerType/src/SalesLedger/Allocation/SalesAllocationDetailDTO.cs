/*
 * Sales allocation detail line that adds one nullable flag to the base allocation detail.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
{
    [DataContract]
    public class SalesAllocationDetailDTO : LedgerInvoice.Allocation.AllocationDetailDTO 
    { 
        public SalesAllocationDetailDTO() 
        : base()
        {}

        /// <summary>
        /// Being bool?, the flag can travel as null, leaving it unset rather than false.
        /// </summary>
        [DataMember]
        [DTOField("Sales CashItems")]
        public bool? IsVATAdjustmentDocumentExpected { get { return _IsVATAdjustmentDocumentExpected; } set { _IsVATAdjustmentDocumentExpected = value; } }
        private bool? _IsVATAdjustmentDocumentExpected;

    }
}
