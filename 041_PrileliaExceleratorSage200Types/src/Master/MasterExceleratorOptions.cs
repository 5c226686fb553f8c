/*
 * Option key strings for master record settings.
 */
namespace Prilelia.Excelerator.Sage200.Types.Master
{
    public static class MasterExceleratorOptions
    {
        public const string SavedValidatedImmediately = "SavedValidatedImmediately";
        /// <summary>
        /// The stored key text is "BlankValue", which differs from the member name.
        /// </summary>
        public const string BlankRangeExists = "BlankValue";
    }
}
