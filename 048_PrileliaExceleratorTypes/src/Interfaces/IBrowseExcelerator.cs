/*
 * A browse that runs its lookup through BrowseData. On top of IBrowseBase it adds a caption, a
 * download flag and a read-only NoDataFound flag.
 */
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IBrowseExcelerator : IBrowseBase
    {
        string Caption { get; set; }
        bool IsDownload { get; set; }

        bool NoDataFound { get; }


        BrowseDataResult BrowseData();
    }
}
