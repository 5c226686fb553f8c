/*
 * Option key string for trader settings, using the same text as the master options key.
 */
namespace Prilelia.Excelerator.Sage200.Types.Traders
{
    public static class TraderExceleratorOptions
    {
        public const string SavedValidatedImmediately = "SavedValidatedImmediately";
    }
}
