/*
 * Null, empty or whitespace counts as numeric; otherwise every character must pass char.IsNumber.
 */
namespace Prilelia.Sage200.PurchaseOrder.Server
{
    using System.Linq;

    internal static class Utility
    {
        public static bool IsNumeric(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
                return true;
            return value.All(x => char.IsNumber(x));
        }
    }
}
