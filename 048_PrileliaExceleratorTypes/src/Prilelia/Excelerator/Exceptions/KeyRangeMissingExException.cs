/*
 * Sheet validation error whose message names a key range missing from the sheet.
 */
namespace Prilelia.Excelerator.Exceptions
{
    /// <inheritdoc />
    public class KeyRangeMissingExException : SheetValidationException
    {
        public KeyRangeMissingExException(string rangeName)
            : base("Key Range " + rangeName + " is not present on the sheet")
        {
        }
    }
}
