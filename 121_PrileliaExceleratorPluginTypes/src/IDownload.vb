''' <summary>
''' Declares StartDownloading and AfterFetched, each passing a DownloadArgument whose properties
''' handlers may change.
''' </summary>
Public Interface IDownload

    Event StartDownloading(ByVal arg As DownloadArgument)
    Event AfterFetched(ByVal arg As DownloadArgument)

End Interface
