/*
 * Holds one flag that records whether the don't-show-again option is checked.
 */
namespace Prilelia.Excelerator.Shared.UserControls
{
    public class DontShowAgainControl
    {
        public bool IsDontShowAgainChecked { get; set; }
    }
}
