/*
 * Pairs option keys with typed read helpers. Each extension method asks an
 * IOptionsConfigurationService for one key and passes the default declared beside it, so callers
 * write optService.GetContinueSaveOnErrorOption() instead of repeating the key and default.
 * UseOldRangeFormat is only a key; no reader for it is declared here.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Configuration
{
    public static class BaseExceleratorOptions
    {
        #region Data

        /// <summary>
        /// Changing one of these key strings changes which stored option the matching helper reads.
        /// </summary>
        public const string TransactionSizeOptionKey = "TransactionSize";
        public const int TransactionSizeOptionKeyDefault = 0;

        public const string ContinueSaveOnErrorOptionKey = "ContinueSaveOnError";
        public const bool ContinueSaveOnErrorOptionDefault = false;
        public const string OnlyProcessUnsavedOptionKey = "OnlyProcessUnsaved";
        public const bool OnlyProcessUnsavedOptionDefault = false;

        public const string OnlyProcessUnvalidatedOptionKey = "OnlyProcessUnvalidated";
        public const bool OnlyProcessUnvalidatedOptionDefault = false;

        // use this option to determine whether to use the old range format
        public const string UseOldRangeFormat = "UseOldRangeFormat";


        /// <summary>
        /// Uses the integer overload with default 0. The other three helpers use the boolean
        /// overload with default false.
        /// </summary>
        public static int GetTransactionSizeOptionKeyOption(this IOptionsConfigurationService optService)
        {
            return optService.GetIntegerValue(TransactionSizeOptionKey, TransactionSizeOptionKeyDefault);
        }

        public static bool GetContinueSaveOnErrorOption(this IOptionsConfigurationService optService)
        {
            return optService.GetBooleanValue(ContinueSaveOnErrorOptionKey, ContinueSaveOnErrorOptionDefault);
        }

        public static bool GetOnlyProcessUnsavedOption(this IOptionsConfigurationService optService)
        {
            return optService.GetBooleanValue(OnlyProcessUnsavedOptionKey, OnlyProcessUnsavedOptionDefault);
        }

        public static bool GetOnlyProcessUnvalidatedOption(this IOptionsConfigurationService optService)
        {
            return optService.GetBooleanValue(OnlyProcessUnvalidatedOptionKey, OnlyProcessUnvalidatedOptionDefault);
        }

        #endregion
    }
}
