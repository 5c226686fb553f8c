using System.Drawing;
using System.Resources;

namespace My.Resources
{
    /// <summary>
    /// The images the C# controls of this part show (the VB files have their own My.Resources).
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager _resourceManager;

        internal static ResourceManager ResourceManager =>
            _resourceManager ?? (_resourceManager = new ResourceManager("Prilelia.Excelerator.Shared.SharedResources", typeof(Resources).Assembly));

        internal static Bitmap answer_good16 => (Bitmap)ResourceManager.GetObject(nameof(answer_good16));
        internal static Bitmap close => (Bitmap)ResourceManager.GetObject(nameof(close));
        internal static Bitmap exit_1 => (Bitmap)ResourceManager.GetObject(nameof(exit_1));
        internal static Bitmap save => (Bitmap)ResourceManager.GetObject(nameof(save));
        internal static Icon PrileliaIcon => (Icon)ResourceManager.GetObject(nameof(PrileliaIcon));
    }
}
