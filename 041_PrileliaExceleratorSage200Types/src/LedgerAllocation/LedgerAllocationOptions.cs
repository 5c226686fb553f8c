/*
 * Option key strings for ledger allocation settings. Each constant's text equals its own name.
 */
namespace Prilelia.Excelerator.Sage200.Types.LedgerAllocation
{
    public static class LedgerAllocationOptions
    {
        public const string DownloadOnAccountSelection = "DownloadOnAccountSelection";
        public const string BankChargesArraySize = "BankChargesArraySize";
    }
}
