/*
 * Lists message box outcomes; None, as zero, is the default value.
 */
namespace Prilelia.Wpf.Enums
{
    public enum MessageBoxWindowResult
    {
        None,
        OK,
        Cancel,
        Yes,
        No
    }
}
