/*
 * Base class for download browses. It uses a download form factory when no other factory is set,
 * shows the browse through the simple-browse base, and then titles the form. Copying each line's
 * results does nothing and filtering returns null. After the base copy step, the clear option
 * chosen on a download form is kept for callers. Subclasses supply the code list.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class DownloadBrowseBase<T> : SimpleBrowseBase<T>
    {
        protected DownloadClearOptionEnum _downloadClearOption;
        public DownloadClearOptionEnum DownloadClearOption { get { return _downloadClearOption; } }
        public abstract List<String> CodeList();
        public virtual String Title { get; set; }

        protected DownloadBrowseBase(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {

            // This default title is applied to the form after each display.
            Title = "Download";
        }

        protected override void CopyResults(int lineIndex, T resultSet)
        {

        }

        public override bool DisplayBrowse()
        {

            // An injected factory is kept; the download factory only fills a missing one.
            if (BrowseFormFactory == null)
            {
                BrowseFormFactory = new DownloadFormFactory();
            }

            bool browseResult = base.DisplayBrowse();

            BrowseForm.Title = Title;

            return browseResult;
        }

        protected override IList FilterRecord(string value, IList<T> checkValueInItems)
        {
            return null;

        }

        protected override void InternalCopyResults()
        {
            base.InternalCopyResults();

            // Only a DownloadForm carries a clear option; for any other form the previous value
            // stays.
            if (BrowseForm is DownloadForm)
            {
                var downloadForm = BrowseForm as DownloadForm;
                _downloadClearOption = downloadForm.DownloadClearOption;
            }
        }
    }
}
