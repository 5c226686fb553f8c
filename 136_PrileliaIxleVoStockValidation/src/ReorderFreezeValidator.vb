' Restricts a stock record's ReorderFreeze flag to Y or N, with blank values allowed.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation

#End Region

Public Class ReorderFreezeValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
' Trailing spaces are trimmed before comparing, so "N " passes. Any other non-blank value adds the
' InvalidReorderFreeze message.
If Not String.IsNullOrWhiteSpace(objectToValidate.ReorderFreeze) AndAlso
           objectToValidate.ReorderFreeze.TrimEnd() <> "Y" AndAlso
           objectToValidate.ReorderFreeze.TrimEnd() <> "N" Then
AddMessage("CommonValidatorException.InvalidReorderFreeze")

            Return False
        Else
            Return True
        End If
    End Function

    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"ReorderFreeze"}

    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
