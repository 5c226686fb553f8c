using System.Collections.ObjectModel;
using Prilelia.Excelerator.Sage200.PriceBands.UI;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Xunit;

namespace Prilelia.Tests.PriceBandScreens
{
    // The side-by-side download wizard's band rows (027). The other screens' view models build on
    // WPF windows, which do not load under Mono.
    public class PriceBandScreenTests
    {
        [Fact]
        public void DownloadRow_FindsItsBandByTheExactName_AndAPickedBandRenamesTheRow()
        {
            var bands = new ObservableCollection<PriceBandBrowseDTO> { new PriceBandBrowseDTO("Trade", "Trade prices", "Universal"), new PriceBandBrowseDTO("trade", "Lower case", "Limited") };
            var row = new PriceBandDownloadVM { Name = "trade", PriceBands = bands };

            Assert.Equal("Lower case", row.SelectedPriceBandItem.Description);

            row.SelectedPriceBandItem = bands[0];
            Assert.Equal(("Trade", "Trade prices"), (row.Name, row.Description));
        }

        // A list reload clears the bound selection; the row keeps its band.
        [Fact]
        public void DownloadRow_ClearedSelection_KeepsTheRowsBand()
        {
            var row = new PriceBandDownloadVM { Name = "Trade", PriceBands = new ObservableCollection<PriceBandBrowseDTO> { new PriceBandBrowseDTO("Trade", "Trade prices", "Universal") } };

            row.SelectedPriceBandItem = null;

            Assert.Equal(("Trade", "Trade prices"), (row.Name, row.SelectedPriceBandItem.Description));
        }
    }
}
