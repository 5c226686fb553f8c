Imports Prilelia.IxleVo.Finance.Types.GL

Public Class DownloadPostedControl

    Public Property NLJournalsAPI As INLJournalsAPI
        Get
            ' Returns Nothing when there is no view model or the DataContext is some other type.
            Return TryCast(DataContext, PostedJournalsDownloadVM)?.NLJournalsAPI
        End Get
        Set(value As INLJournalsAPI)
            ' The first set creates the view model; each set then hands it the API.
            If DataContext Is Nothing Then DataContext = New PostedJournalsDownloadVM
            CType(DataContext, PostedJournalsDownloadVM).NLJournalsAPI = value
        End Set
    End Property
End Class
