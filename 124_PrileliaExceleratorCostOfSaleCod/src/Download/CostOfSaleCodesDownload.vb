' Supplies the browse that lists cost of sale codes for download and turns the user's selection
' into a list of codes. GetData reads every record from FinanceBrowseAPI, which must be assigned
' before it runs, and stores the built rows in ItemSource. CodeList later reads the selected rows
' back from that same ItemSource, so it depends on GetData having filled it.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

Namespace Download
	Public Class CostOfSaleCodesDownload(Of TMasterRecordDTO)
		Inherits DownloadBrowseBase(Of TMasterRecordDTO)

		Public Sub New(browseParams As IBrowseExceleratorBaseParams)
			MyBase.New(browseParams)
		End Sub

		Public Property FinanceBrowseAPI As ICostOfSaleCodesBrowseAPI

		Protected Overrides Sub ConfigureBrowse()
			Dim browseColumns As New List(Of ColumnDetails)
			With New ColumnFactory(Of CostOfSaleCodesDownloadDTO)
				browseColumns.Add(.Create("CostOfSaleCodes", Function(x) x.CostOfSaleCodes))
				browseColumns.Add(.Create("Description", Function(x) x.Description))
			End With
			IsMultiSelectionAllowed = True
			UseMultiSelection = True

			ItemSource.Caption = "Download"

		End Sub


		Protected Overrides Function GetData() As System.Collections.Generic.IList(Of TMasterRecordDTO)
			Dim source As New ItemSource(Of TMasterRecordDTO)
			Dim data As New List(Of CostOfSaleCodesDownloadDTO)

			For Each rec In FinanceBrowseAPI.GetAllData.ToList

				Dim record As New CostOfSaleCodesDownloadDTO
				' The code is the sales category followed directly by the stock category, with no
				' separator, so "AB" and "CD" give "ABCD".
				record.CostOfSaleCodes = rec.SalesGLCategory & rec.StockGLCategory
				record.Description = rec.Description

				data.Add(record)

			Next
			source.Items = data
			ItemSource = source

			' The rows reach the caller only through the ItemSource set above, not through this
			' return value.
			Return Nothing

		End Function

		Public Overrides Function CodeList() As List(Of String)
			Dim codes As New List(Of String)
			'It is possible for the user to create a download containing more than 1 record.

			For idx As Integer = 1 To ItemSource.SelectedData.Count
				' Selected items are cast to CostOfSaleCodesDownloadDTO, the type GetData fills
				' them with; an empty selection gives an empty list.
				codes.Add(CType(ItemSource.SelectedData(idx - 1), CostOfSaleCodesDownloadDTO).CostOfSaleCodes)
			Next
			Return codes
		End Function


	End Class
End Namespace
