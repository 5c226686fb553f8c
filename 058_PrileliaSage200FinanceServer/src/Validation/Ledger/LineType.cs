/*
 * Enumerates the ledger line kinds Nominal, Project, Tax and None, numbered 0 to 3.
 */
namespace Prilelia.Sage200.Finance.Server.Validation.Ledger
{
    internal enum LineType
    {
        Nominal = 0,
        Project = 1,
        Tax = 2,
        None = 3
    }
}
