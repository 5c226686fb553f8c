/*
 * Processing stage flag; None, listed first, is the zero default.
 */
namespace Prilelia.Excelerator.Core
{
    public enum ProcessingMode
    {
        None,
        Validation,
        Save
    }
}
