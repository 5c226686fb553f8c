' Fails a rate whose type is null, empty or whitespace, adding the TypeRequired message; any other
' type passes.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class TypeNotBlank
        Inherits ExchangeRateValidatorBase

        Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
            If String.IsNullOrWhiteSpace(rateDTO.Type) Then
                AddMessage("ExchangeRatesAPIError.TypeRequired")
                Return False
            End If

            Return True
        End Function

    End Class

End Namespace
