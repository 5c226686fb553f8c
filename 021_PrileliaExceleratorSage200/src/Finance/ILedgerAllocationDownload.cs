/*
 * Declares the operations that download a set of traders' allocations into the sheet and then
 * allocate them, with an index and a help page passed along.
 */
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.UI.LedgerAllocation;

namespace Prilelia.Excelerator.Sage200.Finance
{
    public interface ILedgerAllocationDownload
    {
        bool InternalDownloadTradersAllocation(bool fromDownload, List<object> traders, List<string> fieldOrder, int index,
            string allocateHelpPage);

        bool Download(bool fromDownload, List<object> traders, List<string> fieldOrder, int index);

        void Allocate(bool fromDownload, IEnumerable<string> traders, int index, string allocateHelpPage);

        /// <summary>
        /// Because index is passed by ref, any change the implementation makes to it is seen by the
        /// caller.
        /// </summary>
        void Allocate(string trader, ref int index, string allocateHelpPage);
    }
}
