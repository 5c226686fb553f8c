/*
 * Serializable collection of TaxSettlementDetailDTO lines; the second constructor records any
 * editable business object as its parent, and TaxSettlementAccountDTO uses it to own its
 * allocation details.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;
using System.Runtime.Serialization;
using System.Security.AccessControl;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
{
    [CollectionDataContract]
    public class TaxDiscountDetailsList : BusinessListBase<TaxSettlementDetailDTO>
    {
        public TaxDiscountDetailsList() { }
        public TaxDiscountDetailsList(IEditableBusinessObject parent)
        {
            SetParent(parent);
        }
    }
}
