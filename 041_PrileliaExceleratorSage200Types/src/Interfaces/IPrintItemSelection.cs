/*
 * Browse contract that also exposes the selected item strings, an all-records-selected flag and a
 * help page string.
 */
using Prilelia.Excelerator.Types.Interfaces;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Types.Interfaces
{
    public interface IPrintItemSelection : IBrowseExcelerator
    {
        List<string> SelectedItems { get; set; }
        bool AllRecordsSelected { get; set; }
        string HelpPage { get; set; }
    }
}
