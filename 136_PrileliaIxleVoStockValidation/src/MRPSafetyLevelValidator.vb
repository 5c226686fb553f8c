' Limits a stock record's MRPSafetyLevel to S, R or Z, ignoring trailing spaces. A blank or
' missing level is accepted.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
#End Region

Public Class MRPSafetyLevelValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
' Each comparison uses the end-trimmed value, so "R " passes. Leading spaces are kept, so " R"
' fails and adds the InvalidMRPSafetyLevel message.
If Not String.IsNullOrWhiteSpace(objectToValidate.MRPSafetyLevel) AndAlso objectToValidate.MRPSafetyLevel.TrimEnd() <> "S" AndAlso
            objectToValidate.MRPSafetyLevel.TrimEnd() <> "R" AndAlso
            objectToValidate.MRPSafetyLevel.TrimEnd() <> "Z" Then
AddMessage("CommonValidatorException.InvalidMRPSafetyLevel")

Return False
Else
Return True
End If

End Function

    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"MRPSafetyLevel"}

    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
