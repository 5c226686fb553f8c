/*
 * Option key strings for the ledger settings that check for duplicate references and duplicate
 * second references.
 */
namespace Prilelia.Excelerator.Sage200.Types.Ledger
{
    public static class LedgerExceleratorOptions
    {
        public const string CheckForDuplicateReference = "CheckForDuplicateReference";
        public const string CheckForDuplicateSecondReference = "CheckForDuplicateSecondReference";
    }
}
