/*
 * Supplies the application name and the word "invoices" for the shared orders options base to use.
 */
using Prilelia.Excelerator.Sage200.Finance;

namespace Prilelia.Excelerator.Sage200.Invoicing
{
    public class InvoicingOptionsService : OrdersOptionsServiceBase
    {
        protected override string ApplicationName => "Sage200SOPExcelerator";
        protected override string OrderReplacementString => "invoices";
    }
}
