namespace Prilelia.Excelerator.Exceptions
{
    /// <inheritdoc />
    /// <summary>
    /// The base class for all exceptions to do with loading Excel Sheets - must be thrown to be handled correctly.
    /// </summary>
    public class SheetValidationException : Prilelia.Excelerator.Types.Exceptions.ExceleratorException
    {
        /// <param name="message">Message for exception</param>
        public SheetValidationException(string message)
            : base(message)
        {
        }
    }
}
