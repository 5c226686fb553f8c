using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;

namespace Prilelia.Excelerator.UI.Printing
{
    /// <summary>
    /// Almost the same as an BrowseMetadataFeedBased dialog.
    /// 
    /// The only special thing is that you should call the SelectedItems property rather than ViewModel.SelectedFieldValues (html and word).
    /// The reason for this is that a GetData call must be made to get HTML header and footer definitions 
    /// </summary>
    public class PrintItemSelection : BrowseMetadataFeedBased
    {
        private readonly Func<BrowseGetDataArgs> _createBrowseDataArgs;
        private readonly string _helpPage;

        /// <summary>
        /// The list of selected items (primary/unique amongst all records)
        /// </summary>
        public List<string> SelectedItems { get; set; }

        /// <summary>
        /// Has the user selected all the records (not individual named records). 
        /// This allows some efficiency in printing if we subsequently opt.
        /// </summary>
        public bool AllRecordsSelected { get; set;}

        /// <param name="getDataFunc"></param>
        /// <param name="metadataFunc"></param>
        /// <param name="browseExceleratorBaseParams"></param>
        /// <param name="settingsFileName"></param>
        /// <param name="createBrowseDataArgs">The data args to call GetData immediately after user selects the records. This should be a narrow call
        ///  i.e records that are selected and only the fields that are needed
        /// </param>
        /// <param name="helpPage"></param>
        public PrintItemSelection(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc,
                              IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName, Func<BrowseGetDataArgs> createBrowseDataArgs,
            string helpPage = "https://help.example/articles/#!common-topics-publication/printing")
            : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
            // IsDownload is turned off and multi-selection is forced on, so the dialog always
            // allows picking several records and never offers a download.
            _helpPage = helpPage;
            IsDownload = false;
            UseMultiSelectionDelegate = () => true;
            
            // A null factory is replaced with one that returns empty args, so the data-args
            // delegate can always call it.
            if (createBrowseDataArgs == null)
            {
                _createBrowseDataArgs = () => new BrowseGetDataArgs();
            }
            else
            {
                _createBrowseDataArgs = createBrowseDataArgs;
            }
                
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();

            ViewModel.AlwaysGetSelectedData = false;
            ViewModel.Caption = Caption;
            ViewModel.HelpPage = _helpPage;
            // Each call builds fresh args and narrows them to the selected codes and the requested
            // fields. SelectedItems must have been filled first or the Select call throws.
            ViewModel.CreateBrowseDataArgs = getFields =>
            {
                var args = _createBrowseDataArgs();
                args.GetTheseCodes = SelectedItems.Select(o => (object)o).ToList();
                args.GetTheseFields = getFields;
                return args;
            };
            ViewModel.BrowseHeadingText = "Please save any changes before printing.";

            // Copied once when the view model starts, so setting AllRecordsSelected afterwards
            // does not reach the view model.
            ViewModel.AllRecordsSelected = AllRecordsSelected; 
        }

        protected override bool DefaultMultiSelection
        {
            get
            {
                return true;
            }
        }

        protected override void InternalCopyResults(IList selectedData)
        {
            // When no data was found, SelectedItems keeps whatever it held before, which may be
            // null.
            if (ViewModel.NoDataFound)
            {
                return;
            }
            
            // Replaced rather than cleared, so a list a caller still holds from an earlier pick
            // keeps its old contents.
            SelectedItems = new List<string>();
            foreach (var data in selectedData)
            {
                // Null rows are skipped, so the list may end up shorter than the selection.
                if (data != null)
                {
                    SelectedItems.Add(PrimaryColumnValue(data));
                }
            }
        }
    }
}
