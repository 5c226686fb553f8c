' Checks a price list detail's dates: both or neither must be set, the end may not precede the
' start, and the start may not fall inside another dated line for the same code in the parent
' list. Each failure adds a message and returns False.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList

Namespace Validation.PriceListDetail

	Public Class DateValidator
		Inherits SEDTOWarningValidatorBase(Of PriceListDetailDTO)


		Protected Overrides Function InternalValidate(objectToValidate As PriceListDetailDTO) As Boolean
			If (objectToValidate.StartDate.HasValue AndAlso Not objectToValidate.EndDate.HasValue) OrElse (objectToValidate.EndDate.HasValue AndAlso Not objectToValidate.StartDate.HasValue) Then
				AddMessage("DateValidatorException.IncompleteDate")
				Return False
			ElseIf objectToValidate.StartDate.HasValue AndAlso objectToValidate.EndDate.HasValue AndAlso objectToValidate.EndDate < objectToValidate.StartDate Then
				AddMessage("DateValidatorException.InvalidDate", objectToValidate.StartDate.Value, objectToValidate.EndDate.Value)
				Return False
			End If
			Return CheckDatesOverlapping(objectToValidate)
		End Function

		''' <summary>
		''' Only this line's start is tested against each other line's range, inclusive at both
		''' ends: with another line running day 10 to day 20, a start on day 20 fails and a start on
		''' day 5 passes.
		''' </summary>
		Private Function CheckDatesOverlapping(priceListDetail As PriceListDetailDTO) As Boolean
			If Not priceListDetail.StartDate.HasValue Then Return True

			For Each entry As PriceListDetailDTO In priceListDetail.PriceListDTO.Children

				If entry.StartDate Is Nothing Then Continue For

				If priceListDetail.ProductServiceCode.TrimEnd() = entry.ProductServiceCode.TrimEnd() AndAlso entry.SourceID <> priceListDetail.SourceID Then
					If priceListDetail.StartDate >= entry.StartDate Then
						If priceListDetail.StartDate <= entry.EndDate Then
							AddMessage("DateValidatorException.Datesoverlapped", priceListDetail.ProductServiceCode)
							Return False
						End If
					End If
				End If
			Next

			Return True
		End Function
	End Class
End Namespace
