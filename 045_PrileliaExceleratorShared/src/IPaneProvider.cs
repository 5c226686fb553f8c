using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// The task panes the add-in shows its controls in (the range designer, a module's load
    /// information): one pane for each place a view can be shown.
    /// </summary>
    public interface IPaneProvider
    {
        /// <summary>
        /// The pane for the place chosen, made visible for the next control; none for
        /// DoNotDisplay.
        /// </summary>
        IControlContainer GetPane(DisplayOptions displayOption);

        /// <summary>
        /// Hides every pane shown, as when another Excel window comes to the front.
        /// </summary>
        void HidePanes();
    }
}
