/*
 * Declares two download events, whose handlers each receive the same DownloadArgument type.
 */
namespace Prilelia.Excelerator.Types.Plugin
{
    public interface IDownload
    {
        event StartDownloadingEventHandler StartDownloading;
        delegate void StartDownloadingEventHandler(DownloadArgument arg);
        event AfterFetchedEventHandler AfterFetched;
        delegate void AfterFetchedEventHandler(DownloadArgument arg);
    }
}
