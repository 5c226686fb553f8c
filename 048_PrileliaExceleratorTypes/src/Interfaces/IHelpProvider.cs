/*
 * Shows a help file at a navigation key, optionally for a given Windows Forms control.
 * DefaultHelpFile holds a settable file name.
 */
using System.Windows.Forms;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IHelpProvider
    {
        void ShowHelp(string helpFile, string navigationKey);

        void ShowHelp(Control control, string helpFile, string navigationKey);

        string DefaultHelpFile { get; set; }
    }
}
