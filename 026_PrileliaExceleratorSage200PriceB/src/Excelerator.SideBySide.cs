using System.Linq;
using Prilelia.Excelerator.Sage200.Types.Events;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public partial class Excelerator
    {
        /// <summary>
        /// Asks which price bands to download, starting from the bands the sheet names, and lays
        /// the downloaded bands side by side; unless appending, the sheet is cleared first.
        /// </summary>
        private void DownloadPriceBandsForSideBySide(bool appendToSheet)
        {
            var sheetPriceBands = _priceBandsExceleratorService.LoadDtoFromSheet(populateDetails: false).MainPriceBand.PriceBands
                .Where(x => !string.IsNullOrWhiteSpace(x.Name))
                .Select(x => (x.Name, x.SourceId))
                .ToList();

            var downloadSelectionEvent = new SideBySideDownloadSelectionEvent(sheetPriceBands, _priceBandsAPI.GetPriceBandsBrowse);
            EventPublisher.Publish(downloadSelectionEvent);

            var itemDownload = downloadSelectionEvent.Result;
            if (itemDownload == null || !itemDownload.Continue)
            {
                return;
            }

            if (!appendToSheet)
            {
                SpreadsheetIOAPI.ClearAllRanges();
            }
            OutputSideBySidePriceLists(itemDownload.PriceBandsList);
        }
    }
}
