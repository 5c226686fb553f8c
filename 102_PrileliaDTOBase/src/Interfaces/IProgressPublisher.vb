' Publishes progress text messages and hides the progress display.
Namespace Interfaces
    Public Interface IProgressPublisher
        Sub ProgressMessage(message As String)
        Sub HideProgress()
    End Interface
End Namespace
