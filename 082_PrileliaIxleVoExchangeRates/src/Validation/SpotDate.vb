' Requires a spot date exactly when the base record's frequency is "S" and forbids one otherwise.
' Either mismatch fails with a message naming that frequency.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class SpotDate
        Inherits ExchangeRateValidatorBase

        Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
            With rateDTO
                ' Replaces any earlier parameters with the rate's own Frequency, not the base
                ' record's.
                MessageParameters = New String() {.Frequency}.ToList()

                If .BaseRecordDTO.Frequency = "S" And Not .SpotDate.HasValue Then
                    AddMessage(rateDTO, "ExchangeRatesAPIError.SpotDateMissing", .BaseRecordDTO.Frequency)
                    Return False
                ElseIf .BaseRecordDTO.Frequency <> "S" And .SpotDate.HasValue Then
                    AddMessage(rateDTO, "ExchangeRatesAPIError.SpotDateNotAllowed", .BaseRecordDTO.Frequency)
                    Return False
                End If
            End With

            Return True
        End Function

    End Class

End Namespace
