/*
 * Ledger options service for sales invoices, which gives the base the application name
 * "Sage200SalesInvoiceExcelerator".
 */
using Prilelia.Excelerator.Sage200.Finance;

namespace Prilelia.Excelerator.Sage200.SalesInvoice
{
    public class SalesInvoiceOptionsService : LedgerOptionsServiceBase
    {
        protected override string ApplicationName => "Sage200SalesInvoiceExcelerator";
    }
}
