Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.CB

Namespace Browse
''' <summary>
''' The multi-company cash book transactions (ICashBookAPI.GetMultiCompanyReferences), the look-up of
''' the reference range that the download opens; the chosen transaction's batches
''' (DownloadMultiCompanyBatches) are put on the sheet.
''' </summary>
Public Class CBReferences
    Inherits SimpleBrowseBase(Of MultiCompanyReferenceDTO)

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Public Property CashBookAPI As ICashBookAPI

    Protected Overrides Sub ConfigureBrowse()
        Dim columnFactory As New ColumnFactory(Of MultiCompanyReferenceDTO)
        ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
            columnFactory.Create("Reference", Function(x) x.ReferenceID),
            columnFactory.Create("Description", Function(x) x.Description),
            columnFactory.Create("Date", Function(x) x.Date)}
        IsMultiSelectionAllowed = False
    End Sub

    Protected Overrides Function GetData() As IList(Of MultiCompanyReferenceDTO)
        Return CashBookAPI.GetMultiCompanyReferences()
    End Function

    Protected Overrides Sub CopyResults(ByVal useIndex As Integer, ByVal resultSet As MultiCompanyReferenceDTO)
        SpreadsheetIOAPI.PutDTOToSheet(CashBookAPI.DownloadMultiCompanyBatches(resultSet.ReferenceID))
    End Sub
End Class
End Namespace
