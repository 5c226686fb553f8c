' Validation rule that rejects a rate whose base currency is null, empty or whitespace and records
' the BaseRequired message.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Types.Validation
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

Public Class BaseNotBlank
    Inherits ExchangeRateValidatorBase

    Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
        If String.IsNullOrWhiteSpace(rateDTO.Base) Then
            AddMessage("ExchangeRatesAPIError.BaseRequired")
            Return False
        End If

        Return True
    End Function

End Class

End Namespace
