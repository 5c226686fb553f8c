' Declares a callback signature that receives one DownloadArgument and returns nothing.
Namespace Interfaces

    Public Delegate Sub DownloadHandler(args As DownloadArgument)

End Namespace
