' Shows a multi-select browse of cost centres with code, description and currency columns, filled
' from the browse API's download list. When results are copied, the codes of the selected rows are
' used to fetch full cost centre records from the finance API. Those records are then written to
' the sheet one per position, starting at Index, in the order the rows were selected.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.Excelerator.Shared

Namespace Browse

    Public Class CostCentreBrowse
        Inherits SimpleBrowseBase(Of CostCentreDownloadDTO)

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' FinanceBrowseAPI supplies the light rows shown in the browse, and FinanceAPI supplies
        ''' the full records written out. Both must be set before the browse loads or copies.
        ''' </summary>
        Property FinanceBrowseAPI As ICostCentreBrowseAPI
        Property FinanceAPI As ICostCentreAPI

        Protected Overrides Sub ConfigureBrowse()

            Dim col As New List(Of ColumnDetails)
            col.Add(ColumnFactory.Create("Cost Centre", Function(x) x.Code))
            col.Add(ColumnFactory.Create("Description", Function(x) x.Description))
            col.Add(ColumnFactory.Create("Currency", Function(x) x.Currency))
            ItemSource.PropertiesToDisplay = col
            IsMultiSelectionAllowed = True
            ItemSource.Caption = "Cost Centres"
            ItemSource.PropertiesToDisplay = col

        End Sub

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As CostCentreDownloadDTO)

            Throw New NotImplementedException

        End Sub

        Protected Overrides Sub InternalCopyResults()

            Dim selectedDTO = ItemSource.SelectedData.Cast(Of Object).Select(Function(costCentreDownloadDTO) CType(costCentreDownloadDTO, CostCentreDownloadDTO))

            Dim costCentreCodeList = selectedDTO.Select(Function(costCentreDownloadDTO) costCentreDownloadDTO.Code).ToList()

            Dim costCentreList As List(Of CostCentreDTO) = FinanceAPI.GetData(costCentreCodeList)

            Dim offset = 0
            ' Each selected code is matched against the fetched list, so output follows selection
            ' order and not the order GetData returned. Single throws if a code has no match or
            ' more than one. For example, selecting three codes with Index 5 writes them at 5, 6
            ' and 7.
            For Each costCentre As CostCentreDTO In costCentreCodeList.Select(Function(s) costCentreList.Where(Function(x) x.Code = s).Single())
                SpreadsheetIOAPI.PutDTOListToSheet({costCentre}.ToList(), Index + offset)
                offset += 1
            Next

        End Sub

        Protected Overrides Function GetData() As IList(Of CostCentreDownloadDTO)

            Return FinanceBrowseAPI.GetDataForDownload

        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CostCentreDownloadDTO)) As System.Collections.IList

            Return Nothing

        End Function

    End Class

End Namespace
