using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Types.Interfaces
{
    /// <summary>
    /// The browse a master data module (customers, suppliers, stock) downloads its records
    /// through, with IsDownload set.
    /// </summary>
    public interface IMasterDownloadBrowse : IBrowseExcelerator
    {
    }
}
