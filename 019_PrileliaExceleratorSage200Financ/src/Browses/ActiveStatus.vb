' Shows active statuses from the trader API in a code-and-name browse, built with an empty first
' label and False as its first flag; TraderAPI must be set before data is requested.
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Shared.BrowseCore
Namespace Prilelia.Excelerator.Sage200.Finance.Browses

	Public Class ActiveStatus
		Inherits CodeAndNameItemsBrowse

		Public Property TraderAPI As ITraderAPI

		Public Sub New()
			MyBase.New(New CodeAndNameBrowseDTO(False, True, "", "Active Status", "Active Status"))
		End Sub

		Protected Overrides Function GetData() As IList(Of DTO.Base.CodeAndNameDTO)
			Return TraderAPI.GetActiveStatus()
		End Function

	End Class
	
End Namespace
