using System.Windows.Controls;

namespace Prilelia.Wpf
{
    /// <summary>
    /// The button of the Prilelia forms; its look comes from the PrileliaOKButton and
    /// PrileliaCancelButton styles.
    /// </summary>
    public class PrileliaButton : Button
    {
        public PrileliaButton()
        {
            MinWidth = 75;
        }
    }
}
