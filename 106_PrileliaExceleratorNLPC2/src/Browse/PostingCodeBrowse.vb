' Shows a multi-select browse of posting codes with code, description, direct and type columns,
' filled from the browse API's download list. When results are copied, the selected rows' codes
' are sent to the finance API to fetch full posting code records. Each record is then written to
' the sheet on its own, at Index plus its position in the selection.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.Excelerator.Shared

Namespace Browse

    Public Class PostingCodeBrowse
        Inherits SimpleBrowseBase(Of PostingCodeDownloadDTO)

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' FinanceBrowseAPI provides the summary rows listed in the browse, and FinanceAPI returns
        ''' the full PostingCodeDTO records for chosen codes. Both must be assigned before use.
        ''' </summary>
        Property FinanceBrowseAPI As IPostingCodeBrowseAPI
        Property FinanceAPI As IPostingCodeAPI

        Protected Overrides Sub ConfigureBrowse()

            Dim col As New List(Of ColumnDetails)
            col.Add(ColumnFactory.Create("Posting Code", Function(x) x.Code))
            col.Add(ColumnFactory.Create("Description", Function(x) x.Description))
            col.Add(ColumnFactory.Create("Direct", Function(x) x.Direct))
            col.Add(ColumnFactory.Create("Type", Function(x) x.Type))
            ItemSource.PropertiesToDisplay = col
            IsMultiSelectionAllowed = True
            ItemSource.Caption = "Posting Codes"
            ItemSource.PropertiesToDisplay = col

        End Sub

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As PostingCodeDownloadDTO)

            Throw New NotImplementedException

        End Sub

        Protected Overrides Sub InternalCopyResults()

            Dim selectedDTO = ItemSource.SelectedData.Cast(Of Object).Select(Function(postingCodeDownloadDTO) CType(postingCodeDownloadDTO, PostingCodeDownloadDTO))

            Dim postingCodeCodeList = selectedDTO.Select(Function(postingCodeDownloadDTO) postingCodeDownloadDTO.Code).ToList()

            Dim postingCodeList As List(Of PostingCodeDTO) = FinanceAPI.GetData(postingCodeCodeList)

            Dim offset = 0
            ' Selection order decides output order, because each code is looked up in the fetched
            ' list. Single raises an exception when a code matches none or several records. For
            ' example, two selected codes with Index 10 land at 10 and 11.
            For Each postingCode As PostingCodeDTO In postingCodeCodeList.Select(Function(s) postingCodeList.Where(Function(x) x.Code = s).Single())
                SpreadsheetIOAPI.PutDTOListToSheet({postingCode}.ToList(), Index + offset)
                offset += 1
            Next

        End Sub

        Protected Overrides Function GetData() As IList(Of PostingCodeDownloadDTO)

            Return FinanceBrowseAPI.GetDataForDownload

        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of PostingCodeDownloadDTO)) As System.Collections.IList

            Return Nothing

        End Function

    End Class


End Namespace
