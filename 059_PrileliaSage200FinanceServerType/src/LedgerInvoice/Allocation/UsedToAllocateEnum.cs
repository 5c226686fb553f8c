/*
 * Lists which of three identifying fields an allocation matches on.
 */
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
    public enum UsedToAllocateEnum
    {
        Reference,
        SecondReference,
        URN,
    }
}
