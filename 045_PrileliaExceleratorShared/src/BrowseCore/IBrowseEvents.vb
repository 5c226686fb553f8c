Namespace Prilelia.Excelerator.Shared.BrowseCore
''' <summary>
'''   Event definitions for the browser.
''' </summary>
Public Interface IBrowseEvents

    ''' <summary>
    ''' These are nested delegates, so refer to them as IBrowseEvents.AfterCopyResultEventHandler
    ''' and IBrowseEvents.DataSourceSetEventHandler.
    ''' </summary>
    Delegate Sub AfterCopyResultEventHandler(index As Integer, item As Object)

    Delegate Sub DataSourceSetEventHandler(source As Object)
End Interface
End Namespace
