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
        No = 8,
        Next = 16,
        Previous = 32,
        OKCancel = OK | Cancel,
        YesNo = Yes | No,
        YesNoOK = Yes | No | OK,
        YesNoCancelOK = Yes | No | Cancel | OK,
        /// <summary>
        /// The Yes button is captioned Auto Allocate by the form that uses it.
        /// </summary>
        AutoAllocateOKCancel = Yes | OK | Cancel
    }
}
