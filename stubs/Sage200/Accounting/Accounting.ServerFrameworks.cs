// Stand-in for the Sage 200 SDK (not the real SDK): members of Sage.Accounting that the server
// frameworks (058) call and the rest of the stand-in lacks.
using System.Collections.Generic;

namespace Sage.Accounting.TradeLedger
{
    public partial class TradingAllocationEntryView
    {
        /// <summary>Whether the entry can take an allocation; when not, the reason says why.</summary>
        public virtual bool AskCanEntryBeAllocated(out string reason)
        {
            reason = IsQueried ? "The entry is in query."
                : DocumentOutstandingValue == 0 ? "The entry has no outstanding value." : null;
            return reason == null;
        }
    }
}

namespace Sage.Accounting.POP
{
    public static class RequestedDeliveryDatesExtensions
    {
        /// <summary>Adds an empty requested delivery date to a line's dates.</summary>
        public static RequestedDeliveryDate AddNew(this List<RequestedDeliveryDate> dates)
        {
            var date = new RequestedDeliveryDate();
            dates.Add(date);
            return date;
        }
    }
}
