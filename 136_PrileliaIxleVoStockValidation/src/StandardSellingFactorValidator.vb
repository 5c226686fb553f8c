' Requires StandardSellingFactor, when present, to be greater than zero, and reports the offending
' value in the message.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

#End Region

Public Class StandardSellingFactorValidator
	Inherits MasterDTOValidatorBase(Of StockDTO)

	Protected Overrides Function InternalValidate(stockDTO As StockDTO) As Boolean

		' A missing factor is accepted and leaves MessageParameters untouched.
		If Not stockDTO.StandardSellingFactor.HasValue Then
			Return True
		End If

		' The factor's string form becomes the message parameter before the range check.
		MessageParameters = New List(Of String)(New String() {stockDTO.StandardSellingFactor.ToString()})

           ' Zero counts as invalid: 0 fails, while 0.01 passes.
           If stockDTO.StandardSellingFactor.Value <= 0 Then
			AddMessage("StandardSellingFactorValidator.InvalidStandardSellingFactor")

               Return False
           Else
               Return True
           End If
       End Function

	Private _PropertiesValidated As List(Of String) = New List(Of String) From {"StandardSellingFactor"}

       Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
           Get
               Return _PropertiesValidated
           End Get
       End Property
   End Class
