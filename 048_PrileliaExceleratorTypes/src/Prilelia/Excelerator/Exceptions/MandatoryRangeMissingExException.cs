namespace Prilelia.Excelerator.Exceptions
{
    /// <inheritdoc />
    /// <summary>
    /// This exception is raise if the spreadsheet is missing a mandatory range.
    /// </summary>
    public class MandatoryRangeMissingExException : SheetValidationException
    {
        /// <summary>
        /// The range name leads the message, so a null name still builds a message that starts with
        /// " is a mandatory range".
        /// </summary>
        public MandatoryRangeMissingExException(string rangeName)
            : base(rangeName + " is a mandatory range and is not present on the sheet")
        {
        }
    }
}
