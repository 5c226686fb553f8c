/*
 * Option key strings for the price band side-by-side mode and the side-by-side items size.
 */
namespace Prilelia.Excelerator.Sage200.Types.PriceBands
{
    public static class PriceBandsExceleratorOptions
    {
        public const string UsePriceBandSideBySide = "UsePriceBandSideBySide";
        public const string SideBySideItemsSize = "SideBySideItemsSize";
    }
}
