using System.Windows;
using System.Windows.Media;

namespace Prilelia.Wpf.Themes.Extensions
{
    public static class ColorExtension
    {
        /// <summary>
        /// Puts the accent colour and three paler shades of it (80, 60 and 40 per cent opaque),
        /// with a brush for each, into the resources.
        /// </summary>
        public static void CreateAccentColors(this Color color, ResourceDictionary resources)
        {
            resources["AccentColor"] = color;
            resources["AccentColorBrush"] = new SolidColorBrush(color);
            byte[] alphas = { 204, 153, 102 };
            for (int i = 0; i < alphas.Length; i++)
            {
                var shade = Color.FromArgb(alphas[i], color.R, color.G, color.B);
                resources["AccentColor" + (i + 2)] = shade;
                resources["AccentColorBrush" + (i + 2)] = new SolidColorBrush(shade);
            }
        }
    }
}
