using System.Diagnostics;

namespace Prilelia.Wpf
{
    public static class Utils
    {
        /// <summary>
        /// Opens the help page in the default browser.
        /// </summary>
        public static void ShowHelpPage(string helpPage)
        {
            if (string.IsNullOrWhiteSpace(helpPage))
            {
                return;
            }
            Process.Start(new ProcessStartInfo(helpPage) { UseShellExecute = true });
        }
    }
}
