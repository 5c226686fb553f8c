/*
 * Base view model for a price band row, holding a name, a description and a selection flag, each
 * with change notification.
 */
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public abstract class PriceBandBaseVM : BaseViewModel
    {
        private string _name;
        private string _description;
        /// <summary>
        /// Starts true, so every row built from this base begins selected.
        /// </summary>
        private bool _isSelected = true;

        public string Name
        {
            get => _name;
            set
            {
                _name = value;
                // Name raises its change notification on every assignment, even when the value is
                // unchanged.
                OnPropertyChanged(nameof(Name));
            }
        }

        public string Description
        {
            get => _description;
            set => SetPropertyValue(value, ref _description, nameof(Description));
        }

        public bool IsSelected
        {
            get => _isSelected;
            set => SetPropertyValue(value, ref _isSelected, nameof(IsSelected));
        }
    }
}
