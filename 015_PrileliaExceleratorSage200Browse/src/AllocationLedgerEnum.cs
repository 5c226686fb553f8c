/*
 * Defines a two-member enumeration with the explicit values 0 and 1.
 */
namespace Prilelia.Excelerator.Sage200.Browses
{
    public enum AllocationLedgerEnum
    {
        SL = 0,
        PL = 1,
    }
}
