using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System.Collections.ObjectModel;
using System.Linq;


namespace Prilelia.Excelerator.Sage200.PriceBands.ViewModels
{
    public class PriceBandDownloadVM : PriceBandBaseVM
    {
        private string _name;

        /// <summary>
        /// Gets a bool for the value for whether we expect "Zero Prices" to be ignored
        /// - Assumes that the value has been set i.e. we are seeing the dataset
        /// </summary>
        public bool IgnoreZeroPrice { get; set; }

        /// <summary>
        /// Gets a bool for the value for whether we expect Prices which are set to "Use Standard Price" to be ignored
        /// - Assumes that the value has been set i.e. we are seeing the dataset
        /// </summary>
        public bool IgnoreUseStandardPrice { get; set; }

        /// <summary>
        /// Gets or sets the name of the price band,
        /// - can be set when user selects a value from the browse, so we make the Property "observable"
        /// </summary>
        public string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                // Raises the change notification on every set, even when the value is unchanged,
                // because browse selection writes this property.
                OnPropertyChanged(nameof(Name));
            }
        }

        public object SourceId { get; set; }
        private string _description;
        public string Description
        {
            get { return _description; }
            set { SetPropertyValue(value, ref _description, nameof(Description)); }
        }

        /// <summary>
        /// List of Price Bands
        /// </summary>
        public ObservableCollection<PriceBandBrowseDTO> PriceBands {get;set;}

        private PriceBandBrowseDTO _selectedItem;
        /// <summary>
        /// Gets or sets the price band that has been selected, this is a lookup based on a name (<see cref="Name"/>) that has been set.  
        /// </summary>
        public PriceBandBrowseDTO SelectedPriceBandItem
        {
            get
            {
                // The match by Name is computed once and then cached. A later change to Name does
                // not refresh it unless the selection is reset to null.
                if (_selectedItem == null && !string.IsNullOrWhiteSpace(Name)
                    && PriceBands != null)
                    _selectedItem = PriceBands.Where(f => (f.Name ?? "") == (Name ?? "")).FirstOrDefault();

                return _selectedItem;
            }
            set
            {
                SetPropertyValue(value, ref _selectedItem, nameof(SelectedPriceBandItem));
                //Change the name to match the selected price band
                if (_selectedItem != null)
                {
                    Name = _selectedItem.Name;
                    Description = _selectedItem.Description;
                }
            }
        }


        public PriceBandDownloadType GetDownloadType()
        {
            return GetDownloadType(IgnoreZeroPrice, IgnoreUseStandardPrice);
        }
        /// <summary>
        /// Both flags map to the combined type. Both false gives RetrieveAll. For example (true,
        /// false) gives IgnoreZeroPrice.
        /// </summary>
        public static PriceBandDownloadType GetDownloadType(bool ignoreZeroPrice, bool ignoreStandardPrice)
        {
            if (ignoreZeroPrice && ignoreStandardPrice)
                return PriceBandDownloadType.IgnoreZeroPriceAndStandardPriceIndicated;
            else if (ignoreZeroPrice)
                return PriceBandDownloadType.IgnoreZeroPrice;
            else if (ignoreStandardPrice)
                return PriceBandDownloadType.IgnoreStandardPrice;

            return PriceBandDownloadType.RetrieveAll;
        }
    }
}
