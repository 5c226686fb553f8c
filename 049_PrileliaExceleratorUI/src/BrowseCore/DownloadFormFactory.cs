/*
 * Creates a new DownloadForm on every call, for browses that need the download form.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public class DownloadFormFactory : IBrowseFormFactory
    {
        public IBrowseForm CreateBrowseForm()
        {
            return new DownloadForm();
        }

    }

}
