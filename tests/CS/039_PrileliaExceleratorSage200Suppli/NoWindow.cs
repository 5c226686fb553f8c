/*
 * Answers the item print and download browse interfaces without showing anything: printing does
 * nothing, BrowseData throws NotSupportedException, and DisplayBrowse only counts its calls.
 */
using System;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Tests.Sage200Clients
{
    // The print's layout and item pickers and the download picker are windows.
    public class NoWindow : IItemPrint, IMasterDownloadBrowse
    {
        public int Opened;
        public void PrintItems() { }
        public string Caption { get; set; }
        public bool IsDownload { get; set; }
        public bool NoDataFound => false;
        public BrowseDataResult BrowseData() => throw new NotSupportedException();
        public bool UseMultiSelection { get; set; }
        /// <summary>
        /// Opened goes up by one on every call, so a test can assert how often a picker was asked
        /// for; the result is always false.
        /// </summary>
        public bool DisplayBrowse() { Opened++; return false; }
        public bool IsFastEntry { get; set; }
        public string EnteredValue { get; set; }
        public bool DontFilterIfOneFound { get; set; }
    }
}
