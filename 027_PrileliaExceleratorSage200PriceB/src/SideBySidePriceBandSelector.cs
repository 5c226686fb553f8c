/*
 * Dialog form for the side-by-side price band confirmation, adding nothing to its base.
 */
using Prilelia.Excelerator.UI;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public class SideBySidePriceBandSelector : ValidationFormWithAsync<PriceBandSelectorSave>
    {
    }
}
