Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.IxleVo.Finance.Types.GL

''' <summary>The unposted journals to pick one from for download: reference and description.</summary>
Public Class NLJournalsItemBrowse
    Inherits SimpleBrowseBase(Of NLJournalsUnPostedDownloadDTO)

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Public Property NLJournalsAPI As INLJournalsAPI

    ''' <summary>
    ''' The browse shows two columns, Journal from Reference and Description. Only one journal can
    ''' be picked.
    ''' </summary>
    Protected Overrides Sub ConfigureBrowse()
        Dim columnFactory As New ColumnFactory(Of NLJournalsUnPostedDownloadDTO)
        ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
            columnFactory.Create("Journal", Function(x) x.Reference),
            columnFactory.Create("Description", Function(x) x.Description)}
        IsMultiSelectionAllowed = False
    End Sub

    ''' <summary>
    ''' Each load asks the API for the unposted journals. NLJournalsAPI must be set before this
    ''' runs.
    ''' </summary>
    Protected Overrides Function GetData() As IList(Of NLJournalsUnPostedDownloadDTO)
        Return NLJournalsAPI.GetUnpostedJournalsNo()
    End Function
End Class

''' <summary>The posted journals to pick a journal number or transaction group from.</summary>
Public Class NLJournalsPostedDownload
    Inherits SimpleBrowseBase(Of NLJournalsPostedDownloadDTO)

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Public Property NLJournalsAPI As INLJournalsAPI

    ''' <summary>
    ''' The browse shows two columns, Journal from Reference and Transaction Group. Only one row can
    ''' be picked, either by journal or by group.
    ''' </summary>
    Protected Overrides Sub ConfigureBrowse()
        Dim columnFactory As New ColumnFactory(Of NLJournalsPostedDownloadDTO)
        ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
            columnFactory.Create("Journal", Function(x) x.Reference),
            columnFactory.Create("Transaction Group", Function(x) x.TransactionGroup)}
        IsMultiSelectionAllowed = False
    End Sub

    ''' <summary>
    ''' Each load asks the API for the posted journals. NLJournalsAPI must be set before this runs,
    ''' since it is called with no check.
    ''' </summary>
    Protected Overrides Function GetData() As IList(Of NLJournalsPostedDownloadDTO)
        Return NLJournalsAPI.GetPostedJournalsNo()
    End Function
End Class
