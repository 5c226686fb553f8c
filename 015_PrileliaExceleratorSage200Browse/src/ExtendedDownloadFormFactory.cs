/*
 * Supplies browse forms for trader downloads: each CreateBrowseForm call returns a fresh
 * DownloadFormTrader.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class ExtendedDownloadFormFactory : IBrowseFormFactory
    {
        public IBrowseForm CreateBrowseForm()
        {
            return new DownloadFormTrader();
        }
    }
}
