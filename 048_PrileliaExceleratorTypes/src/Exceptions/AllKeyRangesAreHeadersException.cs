/*
 * Forwards the message and range to the base constructor, which appends the range and stores it in
 * Data.
 */
namespace Prilelia.Excelerator.Types.Exceptions
{
    public class AllKeyRangesAreHeadersException : ExceleratorException
    {
        public AllKeyRangesAreHeadersException(string message, string range) : base(message,range)
        {
        }
    }
}
