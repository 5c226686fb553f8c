/*
 * Lists message box icon choices; None is zero and thus the default.
 */
namespace Prilelia.Wpf.Enums
{
    public enum MessageBoxWindowIcons
    {
        None,
        Information,
        Question,
        Shield,
        Stop,
        Warning,
        Prilelia,
        Confirmation
    }
}
