/*
 * Three named states, None, Entry and Fixed, numbered 0, 1 and 2 by declaration order.
 */
namespace Prilelia.Excelerator.UI.Converters
{
    public enum RangeSizeEntry
    {
        None,
        Entry,
        Fixed
    }
}
