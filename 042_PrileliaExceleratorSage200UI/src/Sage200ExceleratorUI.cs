/*
 * Handles client UI events. Master-deletion and supplier-price-list-deletion events each open a
 * modal dialog owned by the current window. Every event, including these two, is then passed to
 * the base handler. Only the master deletion writes a result back onto its event, true when the
 * dialog ended with OK, while the price list dialog's result is not read here.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.UI.Master;
using Prilelia.Excelerator.Sage200.UI.SupplierPriceList;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.UI;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;
using System.Windows;

namespace Prilelia.Excelerator.Sage200.UI
{
    public class Sage200ExceleratorUI : ExceleratorUI
    {
        public Sage200ExceleratorUI(IProductState productState) : base(productState)
        {
        }

        protected override void InternalHandle(IClientUIEvent @event)
        {
         

            if (@event is MasterDeletionEvent deletionEvent)
            {
                DisplayMasterDeletion(deletionEvent);
            }
            else if (@event is SupplierPriceListDeleteEvent suppDeleteEvent)
            {
                DisplaySupplierPriceListDeletion(suppDeleteEvent);
            }

            // Reached after any dialog has closed, because ShowDialog blocks until then.
            base.InternalHandle(@event);
        }

        private void DisplayMasterDeletion(MasterDeletionEvent deletionEvent)
        {
            var frm = new DeleteForm();
            // Copies the event's help page onto the dialog's view model before it is shown.
            frm.ViewModel.HelpPage = deletionEvent.HelpPage;
            SetCurrentOwnerHwnd(frm);
            // Result is true only for OK, so closing the dialog in any other way counts as
            // declining.
            deletionEvent.Result = frm.ShowDialog() == MessageBoxWindowResult.OK;
        }

        private void DisplaySupplierPriceListDeletion(SupplierPriceListDeleteEvent supplierPriceListDeleteEvent)
        {
            var frm = new DeletePriceListForm(supplierPriceListDeleteEvent.DeleteSupplierPriceListVM);
            SetCurrentOwnerHwnd(frm);

            frm.ShowDialog();
        }
    }
}
