' Requires a year string that parses as an integer from 0 to 99. A blank year gives YearRequired;
' anything else out of range, such as "2024" or "ab", gives InvalidYear.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class ValidYear
        Inherits ExchangeRateValidatorBase

        Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
            If String.IsNullOrWhiteSpace(rateDTO.Year) Then
                AddMessage("ExchangeRatesAPIError.YearRequired")
                Return False
            Else
                Dim yearNumeric As Integer
                ' Or does not short-circuit, but a failed parse leaves yearNumeric at 0, so the
                ' range tests stay harmless.
                If Not Integer.TryParse(rateDTO.Year, yearNumeric) _
                    Or yearNumeric < 0 _
                    Or yearNumeric > 99 Then

                    AddMessage("ExchangeRatesAPIError.InvalidYear")
                    Return False
                End If
            End If

            Return True
        End Function

    End Class

End Namespace
