' Payment terms browse for trader sheets that fetches the terms from TraderAPI and writes the
' chosen one into the PaymentTermBasis property of T.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses
	Public Class PaymentTermsBasises(Of T As Prilelia.Sage200.Finance.Server.Types.TraderDTO)


		Inherits CodeAndNameItemsBrowse

		Public Sub New()
			MyBase.New(New CodeAndNameBrowseDTO(False, True, , "Payment Term", "Payment Terms"))
		End Sub

		Public Property Excelerator As Prilelia.Excelerator.Core.ExceleratorBase

		Public Property TraderAPI As ITraderAPI

		Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As CodeAndNameDTO)
			' The Name of the pick is written, not its Code, so the cell holds the payment term's
			' display text.
			SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x) x.PaymentTermBasis, resultSet.Name)
		End Sub

		Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
			Return TraderAPI.GetPaymentTerms()
		End Function
	End Class
End Namespace
