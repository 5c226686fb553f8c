/*
 * Immutable result of a price band download choice. It records whether to continue, which price
 * bands were chosen, and the start position option.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Types.Events
{
    public class PriceBandsDownloadSelectionResult
    {
        public List<PriceBandsDTO> PriceBandsList { get; }
        public PriceBandsDownloadSelectionResult(bool @continue,
            List<PriceBandsDTO> priceBandsList,
            DownloadClearOptionEnum downloadStartPosition)
        {
            this.Continue = @continue;
            this.PriceBandsList = priceBandsList;
            this.DownloadStartPosition = downloadStartPosition;
        }
        /// <summary>
        /// The parameterless form means "do not continue". PriceBandsList stays null and
        /// DownloadStartPosition keeps the enum's default value.
        /// </summary>
        public PriceBandsDownloadSelectionResult()
        {
            Continue = false;
        }
        public bool Continue { get; }
        public DownloadClearOptionEnum DownloadStartPosition { get; }
    }
}
