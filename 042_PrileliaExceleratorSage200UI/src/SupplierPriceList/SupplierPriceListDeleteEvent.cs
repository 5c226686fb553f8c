/*
 * Carries a DeleteSupplierPriceListVM through the client UI event system to whichever handler
 * receives it; the field is set once.
 */
using Prilelia.Excelerator.Types.Events;

namespace Prilelia.Excelerator.Sage200.UI.SupplierPriceList
{
    public class SupplierPriceListDeleteEvent : ClientUIEventBase
    {
        public readonly DeleteSupplierPriceListVM DeleteSupplierPriceListVM;

        public SupplierPriceListDeleteEvent(DeleteSupplierPriceListVM deleteSupplierPriceListVM)
        {
            DeleteSupplierPriceListVM = deleteSupplierPriceListVM;
        }
    }
}
