' Warns when a stock record's standard or current cost does not equal the sum of its four
' components. When the warning is ignored, it overwrites the total with that sum. Standard cost is
' checked first, then current cost.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Distribution.Types.ST
#End Region

Public Class StandardAndCurrentCostValidator
	Inherits MasterDTOWarningValidatorBase(Of StockDTO)

	Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
		Dim result As Boolean = True

		With objectToValidate
			' Missing values count as zero, and both sides are rounded to three decimals. For
			' example, material 1.2 plus overhead 0.3 gives 1.5, so a standard cost of 1.5004
			' matches while 1.51 does not.
			If Math.Round(.StandardCost.GetValueOrDefault(), 3) <> Math.Round(.StandardMaterial.GetValueOrDefault +
																				.StandardOverhead.GetValueOrDefault +
																				.StandardLabour.GetValueOrDefault +
																				.StandardSubcontra.GetValueOrDefault, 3) Then
				' If the warning is not ignored, the method returns False at once, so a mismatched
				' current cost is not examined or corrected.
				If Not IgnoreWarning(objectToValidate, "StandardCostException.InvalidStandardCost") Then
					Return False
				End If

                   ' The unrounded component sum replaces StandardCost on the DTO itself, so the
                   ' stored total now matches its parts exactly.
                   .StandardCost = .StandardMaterial.GetValueOrDefault + .StandardOverhead.GetValueOrDefault + .StandardLabour.GetValueOrDefault + .StandardSubcontra.GetValueOrDefault
               End If

			If Math.Round(.CurrentCost.GetValueOrDefault(), 3) <> Math.Round(.CurrentMaterial.GetValueOrDefault() +
																				.CurrentOverhead.GetValueOrDefault() +
																				.CurrentLabour.GetValueOrDefault() +
																				.CurrentSubContract.GetValueOrDefault(), 3) Then
				If Not IgnoreWarning(objectToValidate, "CurrentException.InvalidCurrent") Then
					Return False
				End If

                   ' This is the same correction for CurrentCost, reached only when the
                   ' current-cost warning is ignored.
                   .CurrentCost = .CurrentMaterial.GetValueOrDefault + .CurrentOverhead.GetValueOrDefault + .CurrentLabour.GetValueOrDefault + .CurrentSubContract.GetValueOrDefault
               End If
           End With

		Return result
	End Function
End Class
