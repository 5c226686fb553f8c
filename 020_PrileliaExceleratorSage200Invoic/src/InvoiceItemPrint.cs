/*
 * Abstract base for printing invoice items that passes the event publisher through to ItemPrint
 * and overrides its default layout property.
 */
using Autofac.Events;
using Prilelia.Excelerator.Sage200.Finance.Printing;

namespace Prilelia.Excelerator.Sage200.Invoicing
{
    public abstract class InvoiceItemPrint : ItemPrint
    {
        public InvoiceItemPrint(IEventPublisher eventPublisher) : base(eventPublisher)
        {

        }

        protected override string DefaultLayout { get; }
      
    }
}
