Imports System.Windows

''' <summary>The window that asks which posted journal to download (PostedJournalsDownloadVM).</summary>
Public Class DownloadPostedForm
    Inherits Prilelia.Wpf.PrileliaButtonForm

    Protected Overrides Function CreateButtonFormContent() As FrameworkElement
        Return New DownloadPostedControl()
    End Function
End Class
