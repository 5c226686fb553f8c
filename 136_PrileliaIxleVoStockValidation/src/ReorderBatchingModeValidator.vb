' Accepts a stock record's ReorderBatchingMode only when it is blank or one of Q, M, A, R and D
' after trailing spaces are removed. Any other value records the InvalidReorderBatchingMode
' message.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
#End Region

Public Class ReorderBatchingModeValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
        ' For example, "D  " passes. "d" fails because the comparison is case-sensitive, and " Q"
        ' fails because leading spaces are not trimmed.
        If Not String.IsNullOrWhiteSpace(objectToValidate.ReorderBatchingMode) AndAlso objectToValidate.ReorderBatchingMode.TrimEnd() <> "Q" AndAlso objectToValidate.ReorderBatchingMode.TrimEnd _
            () <> "M" AndAlso objectToValidate.ReorderBatchingMode.TrimEnd() <> "A" AndAlso objectToValidate.ReorderBatchingMode.TrimEnd() <> "R" AndAlso objectToValidate.ReorderBatchingMode.TrimEnd() <> "D" Then
            AddMessage("CommonValidatorException.InvalidReorderBatchingMode")

            Return False
        Else
            Return True
        End If
    End Function

    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"ReorderBatchingMode"}

    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
