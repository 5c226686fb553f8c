/*
 * Gathers help-site page addresses as public string constants that other code reads by name.
 */
namespace Prilelia.Excelerator.UI
{
    public static class HelpPages
    {
        /// <summary>
        /// Being const, each value is copied into callers at compile time, so changes need those
        /// assemblies rebuilt.
        /// </summary>
        public const string HelpDefaultPage = "https://help.vendor.example";
        public const string CommonHelpDefaultPage = "https://help.vendor.example/articles/#!common-topics-publication";
        public const string HelpBrowsePage = "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";
        public const string HelpSavePage = "https://help.vendor.example/";
        public const string HelpSaveLoadDefPage = "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/save-and-load-range-definition";
    }
}
