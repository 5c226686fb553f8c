/*
 * ConfirmationOptions gives each button its own bit so buttons can be combined: Yes | No is 12 and
 * OK | Cancel is 3. ConfirmationIcons is a plain list with None as 0.
 */
using System;

namespace Prilelia.Excelerator.Types.Events
{
    [Flags]
    public enum ConfirmationOptions
    {
        OK = 1,
        Cancel = 2,
        Yes =4,
        No=8
    }

    public enum ConfirmationIcons
    {
        None,
        Information,
        Question,
        Shield,
        Stop,
        Warning,
        Prilelia
    }
}
