/*
 * Lets the user pick a date for the current spreadsheet cell and writes the chosen date back to
 * it. In fast entry mode, a value that already parses as a date is accepted without showing the
 * form. The method returns true when a date is kept or written, and false when the dialog is
 * closed without Yes.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Wpf.Enums;

namespace Prilelia.Excelerator.UI.BrowseCore
{

    public class DateBrowse : BrowseBase, IDateBrowse
    {
        private readonly IProductState _productState;

        public DateBrowse(IBrowseExceleratorBaseParams browseExceleratorBaseParams) :
            base(browseExceleratorBaseParams.SpreadsheetIOAPI,
                browseExceleratorBaseParams.RangeGroupStatusCache,
                browseExceleratorBaseParams.EventPublisher)
        {
            _productState = browseExceleratorBaseParams.ProductState;
        }


        public override bool DisplayBrowse()
        {
            // An empty or non-date entry parses as false, so the picker opens with no date
            // preselected.
            var haveAlreadyGotValue = DateTime.TryParse(EnteredValue, out var currentEntered);
            if (IsFastEntry && haveAlreadyGotValue)
            {
                return true;
            }

            var viewmodel = new DateSelectionViewModel();
            if (haveAlreadyGotValue)
            {
                    viewmodel.SelectedDate = currentEntered;
            }

            var view = new WpfDateSelectionForm(viewmodel);
            // The form gets its owner window from the product state before it is shown as a
            // dialog.
            ExceleratorUI.SetCurrentOwnerHwnd(view, _productState);
            if (view.ShowDialog() == MessageBoxWindowResult.Yes)
            {
                // The cell is written only when the user confirms with Yes.
                SpreadsheetIOAPI.PutValue(Index, CurrentRange, viewmodel.SelectedDate);
                return true;
            }
            return false;
        }

    }
}
