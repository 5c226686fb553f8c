/*
 * View model for picking one price band to download. It links a selected PriceBandBrowseDTO from
 * PriceBands with the inherited Name and Description, in both directions.
 */
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System.Collections.ObjectModel;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public class PriceBandDownloadVM : PriceBandBaseVM
    {
        private PriceBandBrowseDTO _selectedItem;

        public bool IgnoreZeroPrice { get; set; }
        public bool IgnoreUseStandardPrice { get; set; }
        public object SourceId { get; set; }

        public ObservableCollection<PriceBandBrowseDTO> PriceBands { get; set; }

		public PriceBandBrowseDTO SelectedPriceBandItem
        {
            get
            {
                // Resolves the selection lazily from Name by exact, case-sensitive comparison,
                // with null names treated as empty: Name "Retail" matches "Retail" but not
                // "retail". A found item is cached until the setter replaces it. If PriceBands is
                // null or nothing matches, the selection stays null and the lookup runs again on
                // the next read. A blank Name skips the lookup entirely.
                if (_selectedItem == null && !string.IsNullOrWhiteSpace(this.Name))
                {
					// Match must be case sensative
					if (this.PriceBands != null)
						_selectedItem = this.PriceBands.FirstOrDefault(f => (f.Name??"") == (this.Name??""));
                }
                return _selectedItem;
            }
            set
            {
                this.SetPropertyValue(value, ref _selectedItem, nameof(SelectedPriceBandItem));

                // The name is copied from the new item; a cleared selection keeps the current name.
                if (_selectedItem != null)
                {
                    this.Name = _selectedItem.Name;
                    this.Description = _selectedItem.Description;
                }
            }
        }
    }
}
