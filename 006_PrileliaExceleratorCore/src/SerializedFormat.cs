/*
 * Two serialization formats; Binary, listed first, is the zero default.
 */
namespace Prilelia.Excelerator.Core
{
    public enum SerializedFormat
    {
        Binary,
        Document
    }
}
