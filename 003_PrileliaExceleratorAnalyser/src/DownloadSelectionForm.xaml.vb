' Code-behind for the download selection form, which exposes a binding method.
Partial Public Class DownloadSelectionForm
    ''' <summary>
    ''' The data context is assigned to the ctlDownload control only, not to the whole form.
    ''' </summary>
    Public Sub SetDataContext(context As BudgetDownloadView)
        ctlDownload.DataContext = context
    End Sub
End Class
