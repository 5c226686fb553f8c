using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.Sage200.PriceBands.ViewModels
{
    /// <summary>
    /// Price Band Lightbox base view model.
    /// </summary>
    public abstract class PriceBandBaseVM : BaseViewModel
    {
        /// <summary>
        /// New price band rows start out selected.
        /// </summary>
        private bool _isSelected = true;
        /// <summary>
        /// Sets or returns if the Price Band type has been selected
        /// </summary>
        public bool IsSelected
        {
            get { return _isSelected; }
            set { SetPropertyValue(value, ref _isSelected, nameof(IsSelected)); }
        }


        protected PriceBandBaseVM()
        {

        }
    }
}
