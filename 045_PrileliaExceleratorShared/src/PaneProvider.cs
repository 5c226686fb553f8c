using System.Collections.Generic;
using System.Windows.Forms;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Keeps one Excel task pane for each place a view is shown, created on first use and again
    /// once it has been disposed.
    /// </summary>
    public class PaneProvider : IPaneProvider
    {
        private readonly Dictionary<DisplayOptions, EnhancedTaskPane> _panes = new Dictionary<DisplayOptions, EnhancedTaskPane>();

        public IControlContainer GetPane(DisplayOptions displayOption)
        {
            if (displayOption == DisplayOptions.DoNotDisplay)
            {
                return null;
            }
            if (!_panes.TryGetValue(displayOption, out var pane) || pane.IsDisposed)
            {
                pane = new EnhancedTaskPane { ControlDock = DockStyle.Fill };
                _panes[displayOption] = pane;
            }
            // The pane only shows itself while MakeVisible is set (see EnhancedTaskPane).
            pane.MakeVisible = true;
            return pane;
        }

        public void HidePanes()
        {
            foreach (var pane in _panes.Values)
            {
                if (!pane.IsDisposed)
                {
                    pane.HideMe();
                }
            }
        }
    }
}
