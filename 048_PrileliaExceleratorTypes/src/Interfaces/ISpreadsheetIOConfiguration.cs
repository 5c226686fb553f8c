/*
 * Exposes one read-write flag for the loader's settings: whether to check value lengths.
 */
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface ISpreadsheetIOConfiguration
    {
        bool ValidateLengthOnLoad {get; set;}
    }
}
