/*
 * Two operating modes; StandardMode, being first, is the zero default.
 */
namespace Prilelia.Excelerator.Core
{
    public enum ExceleratorMode
    {
        StandardMode,
        EntepriseMode
    }
}
