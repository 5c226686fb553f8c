/*
 * Purchase invoice options service that only overrides ApplicationName, returning a fixed name for
 * this tool.
 */
using Prilelia.Excelerator.Sage200.Finance;

namespace Prilelia.Excelerator.Sage200.PLInvoice
{
    public class PLInvoiceOptionsService : LedgerOptionsServiceBase
    {
        protected override string ApplicationName
        {
            get
            {
                return "Sage200PLInvoiceExcelerator";
            }
        }
    }
}
