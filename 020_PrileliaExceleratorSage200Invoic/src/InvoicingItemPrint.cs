using System.Collections.Generic;
using Autofac.Events;

namespace Prilelia.Excelerator.Sage200.Invoicing
{
    /// <summary>
    /// The invoicing module's item print. Invoices and credit notes print through PrintDocument
    /// (with their own layouts), so the base's print has nothing to choose and prints nothing.
    /// </summary>
    public class InvoicingItemPrint : InvoiceItemPrint
    {
        public InvoicingItemPrint(IEventPublisher eventPublisher) : base(eventPublisher)
        {
        }

        protected override (bool displayBrowse, string selectedLayout) LayoutBrowse() => (false, null);

        protected override List<string> GetItemsSelectedOnSheet() => null;

        protected override List<string> GetAllValuesOnSheet() => null;

        protected override (bool browseItems, List<string> selectedItems) BrowseSelection(List<string> sheetValues, bool isSelectedOnSheet) => (false, null);

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName) => false;
    }
}
