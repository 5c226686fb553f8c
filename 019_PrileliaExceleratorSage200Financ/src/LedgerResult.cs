using System.Collections;
using Prilelia.Excelerator.Types.Browse;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Finance
{
    /// <summary>
    /// Ledger result object incl. a list of column details.
    /// </summary>
    public class LedgerResult
    {
        /// <summary>
        /// list of column details.
        /// </summary>
        public List<ColumnDetails> ColumnDetails { get; set; }
        /// <summary>
        /// result list returned from the web service.
        /// </summary>
        public IList ResultList { get; set; }
        /// <summary>
        /// Ledger name
        /// </summary>
        public string LedgerName { get; set; }
    }
}
