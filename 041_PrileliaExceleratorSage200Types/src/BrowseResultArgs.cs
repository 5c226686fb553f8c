/*
 * Holds a browse outcome: a handled flag, a start index, and the selected rows as name-to-value
 * dictionaries.
 */
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Types
{
    public class BrowseResultArgs
    {
        public bool IsHandled { get; set; }
        public int StartIndex { get; set; }
        public List<Dictionary<string, object>> SelectedItems { get; set; }
    }
}
