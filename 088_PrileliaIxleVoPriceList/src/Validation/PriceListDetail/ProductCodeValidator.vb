' Checks that a price list detail's code exists, first as a stock product and then as a service
' for the list's mode, copying cost, price, unit and description onto the detail when found. An
' unknown code is judged by a configuration value: WARNING defers to IgnoreWarning, FORBIDDEN
' fails, and any other value leaves the result failed.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.DTO.Base

Namespace Validation.PriceListDetail

	Public Class ProductCodeValidator
		Inherits SEDTOWarningValidatorBase(Of PriceListDetailDTO)

		Property StockDAO As IStockDAO

		Property OPServiceDAO As IOPServiceDAO

		Property POServiceDAO As IPOServiceDAO

		Private _detailDto As PriceListDetailDTO

		Protected Overrides Function InternalValidate(objectToValidate As PriceListDetailDTO) As Boolean
			Dim result As Boolean = ValidStockService(objectToValidate)
			' The detail is held in a field and marked savable on every call, whatever the
			' outcome.
			_detailDto = objectToValidate
			_detailDto.IsSavable = True

			If Not result Then
				Dim value As String
				' The mode enum is used as a Boolean here: a nonzero value reads OPPLISTVAL and
				' zero reads POPLISTVAL.
				If objectToValidate.PriceListDTO.Mode Then
					value = SageConfig.GetString("OPPLISTVAL")
				Else
					value = SageConfig.GetString("POPLISTVAL")
				End If

				Select Case value
					Case "WARNING"
						result = True
						If Not IgnoreWarning(objectToValidate, "ProductCodeValidator.ProductOrServiceCodeNotExist", objectToValidate.ProductServiceCode) Then
							result = False
						End If
					Case "FORBIDDEN"
						result = False
				End Select
			End If

			Return result
		End Function


		Private Function GetOptionList() As List(Of WarningOption)
			Dim optionList As List(Of WarningOption) = Nothing

			Return optionList
		End Function


		Protected Function ValidStockService(objectToValidate As PriceListDetailDTO) As Boolean
			' Only the first stock row is used; stock is searched with a trimmed code, services
			' with the code as given.
			Dim foundData As IList(Of StockDTO) = StockDAO.GetData(objectToValidate.ProductServiceCode.TrimEnd())

			If foundData IsNot Nothing AndAlso foundData.Count > 0 Then
				Dim stock = foundData(0)
				objectToValidate.StandardCost = stock.Cost
				objectToValidate.StandardPrice = stock.Price
				objectToValidate.Unit = stock.Unit
				objectToValidate.ProductDescription = stock.Description
				stock = Nothing

				Return True
			Else
				' OP services supply ListPrice as the standard price, PO services LastPrice; a
				' mode matching neither returns False.
				If objectToValidate.PriceListDTO.Mode = EnumPriceListMode.OP Then
					Dim opService As OPServiceDTO = OPServiceDAO.GetData(objectToValidate.ProductServiceCode)
					If opService IsNot Nothing Then
						With opService
							objectToValidate.StandardCost = .Cost
							objectToValidate.StandardPrice = .ListPrice
							objectToValidate.Unit = .Unit
							objectToValidate.ProductDescription = .Description
						End With
						Return True
					End If
				End If

				If objectToValidate.PriceListDTO.Mode = EnumPriceListMode.PO Then
					Dim poService As POServiceDTO = POServiceDAO.GetData(objectToValidate.ProductServiceCode)
					If poService IsNot Nothing Then
						With poService
							objectToValidate.StandardCost = .Cost
							objectToValidate.StandardPrice = .LastPrice
							objectToValidate.Unit = .Unit
							objectToValidate.ProductDescription = .Description
						End With
						Return True
					End If
				End If

				Return False
			End If
		End Function
	End Class
End Namespace
