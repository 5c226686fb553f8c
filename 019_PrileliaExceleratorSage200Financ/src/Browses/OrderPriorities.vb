' Code-and-name browse of order priorities fetched from TraderAPI, which must be set before
' GetData runs; writing the pick back is left to the base class.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses
	Public Class OrderPriorities
		Inherits CodeAndNameItemsBrowse

		Public Property TraderAPI As ITraderAPI

		Public Sub New()
			MyBase.New(New CodeAndNameBrowseDTO(True, False, "Priority", , "Order Priorities"))
		End Sub


		Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
			Return TraderAPI.GetOrderPriorities()
		End Function
	End Class
End Namespace
