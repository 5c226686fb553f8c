' Validates a stock record's StandardCostFreeze flag as N or Y. A missing flag is filled in with N
' on the DTO itself.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

#End Region

Public Class StandardCostFreezeValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean

' A null, empty or whitespace flag is replaced by "N" and passes, so downstream code always sees a
' value after this step.
If String.IsNullOrWhiteSpace(objectToValidate.StandardCostFreeze) Then
objectToValidate.StandardCostFreeze = "N"
Return True
        Else
            ' Trailing spaces are ignored, so "Y " passes unchanged on the DTO, while "X" fails.
            If objectToValidate.StandardCostFreeze.TrimEnd() <> "N" AndAlso objectToValidate.StandardCostFreeze.TrimEnd() <> "Y" Then
	AddMessage("StandardCostFreezeValidatorException.InvalidStandardCostFreeze")

                Return False
            End If
        End If

Return True
End Function

Private _PropertiesValidated As List(Of String) = New List(Of String) From {"StandardCostFreeze"}

Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
Get
Return _PropertiesValidated
End Get
End Property
End Class
