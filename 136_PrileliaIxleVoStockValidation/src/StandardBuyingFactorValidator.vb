' Rejects a StandardBuyingFactor that is zero or negative, and allows a missing factor.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

#End Region

Public Class StandardBuyingFactorValidator
	Inherits MasterDTOValidatorBase(Of StockDTO)

	Protected Overrides Function InternalValidate(stockDTO As StockDTO) As Boolean

		' A null factor passes without setting message parameters.
		If Not stockDTO.StandardBuyingFactor.HasValue Then
			Return True
		End If

		MessageParameters = New List(Of String)(New String() {stockDTO.StandardBuyingFactor.ToString()})

		' For example, 0 and -1 fail with the InvalidStandardBuyingFactor message, while 0.5
		' passes.
		If stockDTO.StandardBuyingFactor.Value <= 0 Then
			AddMessage("StandardBuyingFactorValidator.InvalidStandardBuyingFactor")

			Return False
		Else
			Return True
		End If
	End Function

	Private _PropertiesValidated As List(Of String) = New List(Of String) From {"StandardBuyingFactor"}

	Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class
