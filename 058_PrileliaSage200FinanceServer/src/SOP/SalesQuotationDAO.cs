/*
 * Sales quotation data access takes all of its behaviour from SOPDAOBase and passes its four
 * dependencies through unchanged, including the external-id lookup typed to SOPOrder.
 */
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Finance.Server.SOP
{
    public class SalesQuotationDAO : SOPDAOBase, ISalesQuotationDAO
    {
        public SalesQuotationDAO(IDAOServiceAggregate daoServiceAggregate, IStockSDAO stockSDAO, INominalAccountSDAO nominalAccountSDAO, IItemByExternalId<SOPOrder> salesOrderByExternalId)
            : base(daoServiceAggregate, stockSDAO, nominalAccountSDAO, salesOrderByExternalId)
        {
        }

    }
}
