' Validates a stock record's MakeOrBuy flag against M, B and A. When the flag is missing, the
' validator defaults it to A on the DTO itself.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

#End Region

Public Class MakeOrBuyValidator
	Inherits MasterDTOValidatorBase(Of StockDTO)

	Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean

		' A null, empty or whitespace flag is not an error: it is overwritten with "A" and the
		' record passes, so later code sees a filled value.
		If String.IsNullOrWhiteSpace(objectToValidate.MakeOrBuy) Then
               objectToValidate.MakeOrBuy = "A"
           Else
               ' Only trailing spaces are ignored in the comparison. "B  " passes but keeps its
               ' spaces on the DTO, while "X" fails.
               If objectToValidate.MakeOrBuy.TrimEnd() <> "M" AndAlso objectToValidate.MakeOrBuy.TrimEnd() <> "B" AndAlso objectToValidate.MakeOrBuy.TrimEnd _
                   () <> "A" Then
                   AddMessage("MakeOrBuyValidatorException.InvalidMakeOrBuy")

                   Return False
               End If
           End If

		Return True
	End Function

	Private _PropertiesValidated As List(Of String) = New List(Of String) From {"MakeOrBuy"}

	Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class
