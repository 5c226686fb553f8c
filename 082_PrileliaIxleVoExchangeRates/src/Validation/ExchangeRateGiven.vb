' Fails a rate whose nullable ExchangeRate has no value, adding ExchangeRateNeeded. Only presence
' is checked, so zero or negative rates pass.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class ExchangeRateGiven
        Inherits ExchangeRateValidatorBase

        Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
            If Not rateDTO.ExchangeRate.HasValue Then
                AddMessage("ExchangeRatesAPIError.ExchangeRateNeeded")
                Return False
            End If

            Return True
        End Function

    End Class

End Namespace
