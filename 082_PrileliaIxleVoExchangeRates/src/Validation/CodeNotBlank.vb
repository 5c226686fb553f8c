' Fails a rate whose currency code is null, empty or whitespace, adding the CurrencyCodeRequired
' message; any other code passes.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class CodeNotBlank
        Inherits ExchangeRateValidatorBase

        Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
            If String.IsNullOrWhiteSpace(rateDTO.Code) Then
                AddMessage("ExchangeRatesAPIError.CurrencyCodeRequired")
                Return False
            End If

            Return True
        End Function

    End Class

End Namespace
