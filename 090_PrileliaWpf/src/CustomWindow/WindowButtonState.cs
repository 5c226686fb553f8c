/*
 * Lists three states for a custom window button: Normal, Disabled, None.
 */
namespace Prilelia.Wpf.CustomWindow
{
    public enum WindowButtonState
    {
        Normal,
        Disabled,
        None
    }
}
