using System;

namespace Prilelia.Wpf.Enums
{
    /// <summary>
    /// Values are single bits, so buttons combine, e.g. Yes | No is 12.
    /// </summary>
    [Flags()]
    public enum MessageBoxWindowButtons
    {
        OK = 1,
        Cancel = 2,
        Yes = 4,
        No = 8
    }
}
