' Limits the StatisticsIndicator held in the record's StockEM sub-object to Y, N, S or E. A blank
' value is allowed.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation

#End Region

Public Class StatisticsIndicatorValidator
	Inherits MasterDTOValidatorBase(Of StockDTO)

	Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
		' The comparisons use the end-trimmed value and are case-sensitive, so "E " passes and "e"
		' fails. StockEM must be present, since it is read without a check.
		If Not String.IsNullOrWhiteSpace(objectToValidate.StockEM.StatisticsIndicator) AndAlso objectToValidate.StockEM.StatisticsIndicator.TrimEnd() <> "Y" AndAlso
			objectToValidate.StockEM.StatisticsIndicator.TrimEnd() <> "N" AndAlso objectToValidate.StockEM.StatisticsIndicator.TrimEnd() <> "S" AndAlso
			objectToValidate.StockEM.StatisticsIndicator.TrimEnd() <> "E" Then
			AddMessage("ECDetailValidatorException.InvalidStatisticsIndicator")

			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' A dotted path is used because the checked value lives on the StockEM sub-object, not on
	''' StockDTO directly.
	''' </summary>
	Private _PropertiesValidated As List(Of String) = New List(Of String) From {"StockEM.StatisticsIndicator"}

	Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class
