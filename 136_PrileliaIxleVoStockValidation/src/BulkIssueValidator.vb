' Checks that StockDTO.BulkItem is present and is Y or N, and reports the failure against the
' BulkItem property.
Imports Prilelia.IxleVo.Common.Validation


Public Class BulkIssueValidator
	Inherits MasterDTOValidatorBase(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Try
			' Sets the return value first, so a value that passes both checks falls through and
			' returns True.
			InternalValidate = True

			If String.IsNullOrWhiteSpace(objectToValidate.BulkItem) Then
				AddMessage("BulkIssueValidatorException.BlankBulkIssue")
				Return False
			End If

			' Only trailing spaces are trimmed, so "Y " passes but " Y" fails.
			If objectToValidate.BulkItem.TrimEnd <> "Y" _
				AndAlso objectToValidate.BulkItem.TrimEnd <> "N" Then

				AddMessage("BulkIssueValidatorException.InvalidBulkIssue")
				Return False
			End If

		Catch ex As Exception
			' Rethrows unchanged and adds no message of its own.
			Throw
		End Try
	End Function

	Private _PropertiesValidated As List(Of String) = New String() _
		{"BulkItem"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class
