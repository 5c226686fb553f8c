''' <summary>
'''  Default values validator for the StockDTO.
''' </summary>
Public Class DefaultValuesValidator
	Inherits Prilelia.IxleVo.Common.Validation.MasterDTOValidatorBase(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)

	Protected Overrides Function InternalValidate(objectToValidate As Types.ST.StockDTO) As Boolean

		' Defaults are filled in only on new records, and only where the field is empty; values
		' already given are kept.
		If objectToValidate.IsNew Then
			With objectToValidate
				If String.IsNullOrWhiteSpace(.BulkItem) Then objectToValidate.BulkItem = "N"
				If Not .StandardSellingFactor.HasValue Then .StandardSellingFactor = 1
				If Not .StandardBuyingFactor.HasValue Then .StandardBuyingFactor = 1
				' BinNumber is replaced only when it is Nothing, so a blank string is kept as it
				' is.
				If .BinNumber Is Nothing Then .BinNumber = ""
				If String.IsNullOrWhiteSpace(.ReorderBatchingMode) Then .ReorderBatchingMode = "Q"
				If String.IsNullOrWhiteSpace(.MRPSafetyLevel) Then .MRPSafetyLevel = "R"
				If Not .InspectCycle.HasValue Then .InspectCycle = 1
				If Not .InspectionYield.HasValue Then .InspectionYield = 100
				If Not .ExpectedPRYield.HasValue Then .ExpectedPRYield = 100
				If String.IsNullOrWhiteSpace(.ReorderFreeze) Then .ReorderFreeze = "N"
				' Copies Description, which may itself be blank, because it is not checked here.
				If String.IsNullOrWhiteSpace(.LongDescription) Then .LongDescription = .Description
				If String.IsNullOrWhiteSpace(.Held) Then .Held = "N"
				If String.IsNullOrWhiteSpace(.Obsolete) Then .Obsolete = "N"
				If String.IsNullOrWhiteSpace(.LevelOfDetail) Then .LevelOfDetail = ""
				If String.IsNullOrWhiteSpace(.VatInclusive) Then .VatInclusive = "N"
			End With
		Else
			' Existing stock records have their Stockbin marked as not new.
			objectToValidate.Stockbin.IsNew = False
		End If


		' Always passes and adds no messages.
		Return True
	End Function
End Class
