/*
 * Event that passes a populate flag and price band code-and-name items to a UI handler, which
 * writes back a flag and a list of strings in Result.
 */
using Prilelia.DTO.Base;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Types.Events
{
    public class SideBySideSaveSelectionEvent : PriceBandUIEvent
    {
        public readonly bool IsPopulate;
        public readonly List<CodeAndNameDTO> PriceBandItems;

        public (bool, List<string>) Result { get; set; }

        public SideBySideSaveSelectionEvent(bool isPopulate, List<CodeAndNameDTO> priceBandItems)
        {
            this.IsPopulate = isPopulate;
            this.PriceBandItems = priceBandItems;
        }
    }
}
