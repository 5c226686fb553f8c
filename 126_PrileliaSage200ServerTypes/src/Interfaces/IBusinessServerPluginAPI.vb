' Events that an implementing class raises in start and end pairs around validation, save and
' delete, plus single download and object-cleanup notifications.
Namespace Interfaces

Public Interface IBusinessServerPluginAPI

#Region "Events"
    Event ValidationStart As ValidationHandler
    Event ValidationEnd As ValidationHandler
    Event SaveStart As SaveHandler
    Event SaveEnd As SaveHandler
    Event DeleteStart As DeleteHandler
    Event DeleteEnd As DeleteHandler
    Event Download As DownloadHandler
    Event CleanupObjects As DisposeHandler
#End Region

End Interface
End Namespace
