' Limits how many digits an exchange rate may have, using the limit stored on the resolved base
' record. The check runs only when a rate is present and ProjectConfig.DA0659 is True.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class ExchangeRateSignificantDigits
        Inherits ExchangeRateValidatorBase

        Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
            With rateDTO
                ' A missing or zero limit becomes 30; for example, SignificantDigits 0 gives a
                ' limit of 30. BaseRecordDTO must already be set by CurrencyBaseExists.
                Dim sigDigits As Integer = If(rateDTO.BaseRecordDTO.SignificantDigits.HasValue AndAlso rateDTO.BaseRecordDTO.SignificantDigits <> 0, rateDTO.BaseRecordDTO.SignificantDigits, 30).Value
                If .ExchangeRate.HasValue AndAlso ProjectConfig.DA0659 Then
                    If Not IsInSignificantDigits(rateDTO.ExchangeRate.Value, sigDigits) Then
                        ' The message parameters are the inherited ones (the source ID), then the
                        ' rate, then the limit.
                        Dim parameters = New List(Of String)
                        parameters.AddRange(MessageParameters)
                        parameters.Add(.ExchangeRate.ToString())

                        parameters.Add(sigDigits.ToString())

                        AddMessage(rateDTO, "ExchangeRatesAPIError.InvalidDecPlaceOnRate", parameters)

                        Return False
                    End If
                End If
            End With
            Return True
        End Function

        ''' <summary>
        ''' Counts the digits of the invariant string form, dropping leading zeros and the point.
        ''' For example, 0.0125 gives "0125", which is 4 digits.
        ''' </summary>
        Private Function IsInSignificantDigits(val As Double, sigDigits As Integer) As Boolean
            ' A minus sign counts as a character and stops the zero trimming, so -0.5 gives "-05",
            ' which is 3. Zeros inside the number stay, so 10.5 gives "105", also 3.
            Return val.ToString(Globalization.CultureInfo.InvariantCulture).TrimStart("0"c).Replace(".", "").Length <= sigDigits
        End Function

    End Class

End Namespace
