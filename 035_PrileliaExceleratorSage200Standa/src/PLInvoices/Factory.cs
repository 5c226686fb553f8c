/*
 * Gives ExceleratorFactory a fresh PLInvoicesObjectBindings module for purchase ledger invoices
 * each time the property is read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PLInvoice;
using Prilelia.Sage200.Invoicing.Server;
using Prilelia.Sage200.PLInvoice.Server;

namespace Prilelia.Excelerator.Sage200.Standard.PLInvoices
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new PLInvoicesObjectBindings();
    }
}
