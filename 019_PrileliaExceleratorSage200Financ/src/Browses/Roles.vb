' Roles browse fed by TraderAPI.GetRoles that writes the selected role back into the cell the
' browse was opened from.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses
	Public Class Roles
		Inherits CodeAndNameItemsBrowse

		Public Sub New()
			MyBase.New(New CodeAndNameBrowseDTO(True, True, , "Description", "Roles"))
		End Sub

		Public Property TraderAPI As ITraderAPI

		Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As CodeAndNameDTO)
			' CurrentRange.RangeName targets the range that launched the browse, and the role's
			' Code is written there, not its name.
			SpreadsheetIOAPI.PutValue(useIndex, CurrentRange.RangeName, resultSet.Code)
		End Sub


		Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
			Dim roles As IList(Of CodeAndNameDTO) = TraderAPI.GetRoles()
			Return roles
		End Function
	End Class
End Namespace
