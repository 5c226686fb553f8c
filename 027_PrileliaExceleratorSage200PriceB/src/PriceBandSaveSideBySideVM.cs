/*
 * Dialog view model listing price bands to confirm for a side-by-side save. IsValid is true only
 * while at least one row is selected. Rows come from code and name pairs, and each row change
 * recomputes validity and refreshes the OK command.
 */
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.ViewModels;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public class PriceBandSaveSideBySideVM : ValidationWithAsyncViewModel
    {
        private ObservableItemsCollection<PriceBandSaveVM> _priceBandsList;

        public ObservableItemsCollection<PriceBandSaveVM> PriceBandsList
        {
            get
            {
                return _priceBandsList;
            }
            set
            {
                _priceBandsList = value;

                this.OnPropertyChanged(nameof(PriceBandsList));
                // Rows start selected, so a non-empty list is valid at once and an empty one is
                // not.
                this.IsValid = _priceBandsList.Any(x => x.IsSelected);

                if (_priceBandsList != null)
                    _priceBandsList.ItemPropertyChangedEvent += itemChanged;
            }
        }

        public PriceBandSaveSideBySideVM(List<Prilelia.DTO.Base.CodeAndNameDTO> defaultPriceBands)
        {
            // Each pair's Code becomes the row's Name, and its Name becomes the row's Description.
            PriceBandsList = new ObservableItemsCollection<PriceBandSaveVM>(defaultPriceBands.Select(x => new PriceBandSaveVM(x.Code, x.Name)).ToList());
        }

        private void itemChanged(object sender, ObservableItemsPropertyChangedEventArgs e)
        {
            this.IsValid = _priceBandsList.Any(x => x.IsSelected);
            // Lets the OK button re-query its enabled state after validity changes.
            this.OKCommand.RaiseCanExecuteChanged();
        }

    }
}
