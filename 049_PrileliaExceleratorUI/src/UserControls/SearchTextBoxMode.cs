/*
 * Two modes, Instant and Regular; Instant is the zero default.
 */
namespace Prilelia.Excelerator.UI.UserControls
{
    public enum SearchTextBoxMode
    {
        Instant,
        Regular
    }
}
