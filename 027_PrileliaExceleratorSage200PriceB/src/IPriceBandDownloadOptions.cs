/*
 * Price-band download options: two settable flags and one read-only ShowItems flag.
 */
namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public interface IPriceBandDownloadOptions
    {
        bool IgnoreUseStandard { get; set; }
        bool IgnoreZeroValue { get; set; }
        bool ShowItems { get; }
    }
}
