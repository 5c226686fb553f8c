/*
 * Reads the boolean option stored under the "DontClearHeader" key with the one-argument overload,
 * so no default is passed from here.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Configuration
{
    public static class TransactionsExOptions
    {
        #region Data
        public const string HeaderClear = "DontClearHeader";

        public static bool GetDontClearOption(this IOptionsConfigurationService optService)
        {
            return optService.GetBooleanValue(HeaderClear);
        }

        #endregion
    }
}
