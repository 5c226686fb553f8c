/*
 * Loads icons from the assembly's embedded resource set and casts each named entry to an Icon.
 */
using System.Drawing;
using System.Resources;

namespace Prilelia.Excelerator.UI.Properties
{
    /// <summary>
    /// The icons in Resources.resx.
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager _resourceManager;

        /// <summary>
        /// Built on first read and reused after that; the base name must match the embedded
        /// resource name.
        /// </summary>
        internal static ResourceManager ResourceManager =>
            _resourceManager ?? (_resourceManager = new ResourceManager("Prilelia.Excelerator.UI.Properties.Resources", typeof(Resources).Assembly));

        /// <summary>
        /// The property name is the lookup key, so renaming it changes which entry is read.
        /// </summary>
        internal static Icon DesktopIcon => (Icon)ResourceManager.GetObject(nameof(DesktopIcon));

        internal static Icon Final => (Icon)ResourceManager.GetObject(nameof(Final));
    }
}
