/*
 * Event that requests a single-list price band download choice. The flag says whether more than
 * one band may be picked, and the handler fills Result.
 */
namespace Prilelia.Excelerator.Sage200.Types.Events
{
    public class SingleListDownloadSelectionEvent : PriceBandUIEvent
    {
        public PriceBandsDownloadSelectionResult Result { get; set; }
        public bool AllowMultiplePriceBands { get; set; }

        public SingleListDownloadSelectionEvent(bool allowMultiplePriceBands)
        {
            this.AllowMultiplePriceBands = allowMultiplePriceBands;
        }
    }
}
