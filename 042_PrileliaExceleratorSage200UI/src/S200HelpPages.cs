/*
 * Help page addresses kept as compile-time constants, each built by appending a page path to
 * HelpPageRoot, which InvoicingPrintBrowse also extends.
 */
namespace Prilelia.Excelerator.Sage200.UI
{
    public static class S200HelpPages
    {
        public const string HelpPageRoot = "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication";

        public const string HelpDefaultPage = HelpPageRoot + "/introducing-excelerator";

        public const string HelpBrowsePage = HelpPageRoot + "/browse-download-sage-data";

        public const string DefaultPrintPage = HelpPageRoot + "/printing";
    }
}
