/*
 * Output targets for printing; Undefined is -1, so zero means Preview.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    public enum PrintModeEnum
    {
        Undefined = -1,
        Preview = 0,
        Spooler = 1,
        Email = 2,
        Printer = 3
    }
}
