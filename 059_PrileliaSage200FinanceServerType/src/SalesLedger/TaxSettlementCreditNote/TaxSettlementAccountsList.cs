/*
 * Serializable collection of TaxSettlementAccountDTO accounts; the header's TraderAllocationList
 * creates it with the header as parent, and TaxSettlementAccountDTO later reads that parent back.
 */
using Prilelia.DTO.Base.Core;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.Security.AccessControl;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
{
    [CollectionDataContract]
    public class TaxSettlementAccountsList : BusinessListBase<TaxSettlementAccountDTO>
    {
        public TaxSettlementAccountsList() { }
        public TaxSettlementAccountsList(IEditableBusinessObject parent)
        {
            SetParent(parent);
        }
    }
}
