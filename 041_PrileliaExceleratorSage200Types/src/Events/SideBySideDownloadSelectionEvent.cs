/*
 * Event that asks a UI handler to pick price bands side by side. It is given default band entries
 * and a callback that returns browse rows for given arguments; the handler stores its choice in
 * Result.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Types.Events
{
    public class SideBySideDownloadSelectionEvent : PriceBandUIEvent
    {
        public readonly List<(string, object)> DefaultPriceBands;
        public readonly Func<BrowseGetDataArgs, List<PriceBandBrowseDTO>> GetPriceBandsFunc;
        public PriceBandsDownloadSelectionResult Result { get; set; }

        public SideBySideDownloadSelectionEvent(List<(string, object)> defaultPriceBands, Func<BrowseGetDataArgs, List<PriceBandBrowseDTO>> getPriceBandsFunc)
        {
            // Both arguments are required, and a null for either throws ArgumentNullException at
            // construction.
            this.DefaultPriceBands = defaultPriceBands ?? throw new ArgumentNullException(nameof(defaultPriceBands));
            this.GetPriceBandsFunc = getPriceBandsFunc ?? throw new ArgumentNullException(nameof(getPriceBandsFunc));
        }
    }
}
