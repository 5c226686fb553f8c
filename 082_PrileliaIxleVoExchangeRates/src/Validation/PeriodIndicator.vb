' Enforces period rules by the frequency of the base record. Frequency "P" needs a period of "A"
' or a whole number from 0 to the LASTPERIOD setting. Any other frequency must leave the period
' blank.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class PeriodIndicator
        Inherits ExchangeRateValidatorBase

        Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
            With rateDTO
                If .BaseRecordDTO.Frequency = "P" Then
                    If String.IsNullOrWhiteSpace(.Period) Then
                        AddMessage("ExchangeRatesAPIError.PeriodIsBlank")
                        Return False
                    Else
                        Dim periodNumeric As Integer
                        ' Uses non-short-circuit And and Or, so every operand is evaluated. With
                        ' LASTPERIOD 12, "A" and "12" pass, while "13", "-1" and "x" fail.
                        If _
                        rateDTO.Period <> "A" And
                            (Not Integer.TryParse(rateDTO.Period, periodNumeric) _
                            Or periodNumeric < 0 _
                            Or periodNumeric > SageConfig.GetShort("LASTPERIOD")) Then

                            AddMessage("ExchangeRatesAPIError.InvalidPeriod")
                            Return False
                        End If
                    End If
                ElseIf .BaseRecordDTO.Frequency <> "P" And Not String.IsNullOrWhiteSpace(.Period) Then
                    ' The base record's frequency is passed as the message parameter.
                    AddMessage(rateDTO, "ExchangeRatesAPIError.PeriodNotAllowed", .BaseRecordDTO.Frequency)
                    Return False
                End If
            End With

            Return True
        End Function

    End Class

End Namespace
