Imports Prilelia.API.Framework
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Namespace Validation.FinancialTransaction.Detail

    ''' <summary>
    ''' Defaults the reporting currency, value, rate and operator on a journal line from the posting
    ''' code's currency. It fails when a base-currency line carries a rate other than 1 or a
    ''' reporting value different from the local value.
    ''' </summary>
    Public Class BaseReportingValidatorNew
        Inherits DetailValidatorNew

        Public Property CurrencyFactory As ICurrencyFactory

        Protected Overrides Function InternalValidate(ByVal nljournalDetail As BusinessDTO) As Boolean

            ' CType throws InvalidCastException if the detail is not an NLJournalDetailDTO.
            Dim nljournalDetail1 As NLJournalDetailDTO = CType(nljournalDetail, NLJournalDetailDTO)
            With nljournalDetail1
                'AP.032
                'Default to the base currency, hence this sets the local value to the base reporting value. 
                'Since this is calculated elsewhere, save a reference to whether or not we should be touching this
                Dim baseRepValueExists = .ReportingValue.HasValue
                ' The flag above must be read before ReportingValue is defaulted on the next
                ' line. Afterwards it would only reflect LocalValue.
                .ReportingCurrencyCode = SageConfig.GetString("NLBASECURR")
                If Not baseRepValueExists Then .ReportingValue = .LocalValue
                ' Without posting code data, the line stays in base currency with reporting value
                ' defaulted to local value, and no rate or operator is set.
                If Not .PostingCodeData Is Nothing Then
                    '     Otherwise it defaults to the cost currency for the posting code. 
                    Dim reportingCurrency As String = .PostingCodeData.CurrencyCode
                    ' A blank posting-code currency means base currency.
                    If String.IsNullOrWhiteSpace(reportingCurrency) Then reportingCurrency = SageConfig.GetString("NLBASECURR").TrimEnd()
                    Dim currencyConv = CurrencyFactory.Create(.NLJournalDTO.TransYear, reportingCurrency, .TransCurrencyType, nljournalDetail1.NLJournalDTO.dated, .NLJournalDTO.TransPeriod)
                    ' Both sides are trimmed of trailing spaces, so a padded config value is not
                    ' mistaken for a foreign currency.
                    If reportingCurrency <> RTrim(SageConfig.GetString("NLBASECURR")) Then
                        '     If it is to defualt to the reporting value for a foreign currency, then a default exchange rate has already been set
                        '     for the curreny, and no further changes nedd be made to the objet. 
                        .ReportingCurrencyCode = reportingCurrency
                        If reportingCurrency = .TransCurrencyCode Then
                            ' ReportingValue defaults to LocalValue above, so this path runs
                            ' only when neither is set. The transaction value is then used
                            ' unchanged, and no rate is stored.
                            If (Not .BaseRepExcRate.HasValue) AndAlso (Not .ReportingValue.HasValue) Then
                                .ReportingValue = .TransactionValue
                                .BaseRepOperator = currencyConv.ConversionOperator
                                Return True
                            End If
                        End If

                        ' An explicit rate takes priority over one derived from the values.
                        If .BaseRepExcRate.HasValue Then
                            currencyConv.ExchangeRate = .BaseRepExcRate
                        Else
                            If baseRepValueExists AndAlso .LocalValue <> 0 AndAlso .ReportingValue <> 0 Then
                                ' The rate is local ÷ reporting for "/" and reporting ÷ local
                                ' otherwise, rounded to 5 decimals. For example, 100 and 80 give
                                ' 1.25 with "/" and 0.8 otherwise.
                                If (currencyConv.ConversionOperator = "/") Then
                                    currencyConv.ExchangeRate = APIUtils.NewRound(.LocalValue / .ReportingValue, 5)
                                Else
                                    currencyConv.ExchangeRate = APIUtils.NewRound(.ReportingValue / .LocalValue, 5)
                                End If
                            End If
                        End If
                        ' A supplied reporting value is kept. Otherwise the local value is
                        ' converted at the rate set above, or at the factory's default rate.
                        If Not baseRepValueExists Then .ReportingValue = currencyConv.ConvertTo(.LocalValue)
                        ' Writing the operator and rate back records the rate actually used on the
                        ' line.
                        .BaseRepOperator = currencyConv.ConversionOperator
                        .BaseRepExcRate = currencyConv.ExchangeRate
                    Else
                        '     If reporting value has changed from local value, then we try to zero it and this will break the balances,
                        '     reporting currency = transaction currency can only be used if there is also a value that gets zeroed.
                        If ((.BaseRepExcRate <> 1.0#) And (.BaseRepExcRate IsNot Nothing)) Or ((.ReportingValue <> .LocalValue) And (.ReportingValue IsNot Nothing)) Then
                            AddMessage("ReptAmtNoCurrencyERROR")
                            Return False
                        End If
                        .BaseRepOperator = currencyConv.ConversionOperator
                        ' Base reporting currency always carries a unit rate.
                        .BaseRepExcRate = 1.0#
                    End If
                End If
                Return True
            End With


        End Function
    End Class
    ''' <summary>
    ''' Older variant taking IFinancialTransDetail. It applies the same rules.
    ''' </summary>
    Public Class BaseReportingValidator

        Inherits DetailValidator


        Public Property CurrencyFactory As ICurrencyFactory


        Protected Overrides Function Validate(nljournalDetail As IFinancialTransDetail) As Boolean
            Dim nljournalDetail1 As NLJournalDetailDTO = CType(nljournalDetail, NLJournalDetailDTO)
            With nljournalDetail1
                'AP.032
                'Default to the base currency, hence this sets the local value to the base reporting value. 
                'Since this is calculated elsewhere, save a reference to whether or not we should be touching this
                Dim baseRepValueExists = .ReportingValue.HasValue
                ' Must follow the flag above, which records whether a reporting value was supplied
                ' before this overwrite.
                .ReportingCurrencyCode = SageConfig.GetString("NLBASECURR")
                If Not baseRepValueExists Then .ReportingValue = .LocalValue
                If Not .PostingCodeData Is Nothing Then
                    '     Otherwise it defaults to the cost currency for the posting code. 
                    Dim reportingCurrency As String = .PostingCodeData.CurrencyCode
                    If String.IsNullOrWhiteSpace(reportingCurrency) Then reportingCurrency = SageConfig.GetString("NLBASECURR").TrimEnd()
                    Dim currencyConv = CurrencyFactory.Create(.NLJournalDTO.TransYear, reportingCurrency, .TransCurrencyType, nljournalDetail1.NLJournalDTO.dated, .NLJournalDTO.TransPeriod)
                    ' Trailing spaces are trimmed on both sides, so padding does not make the base
                    ' currency look foreign.
                    If reportingCurrency <> RTrim(SageConfig.GetString("NLBASECURR")) Then
                        '     If it is to defualt to the reporting value for a foreign currency, then a default exchange rate has already been set
                        '     for the curreny, and no further changes nedd be made to the objet. 
                        .ReportingCurrencyCode = reportingCurrency
                        If reportingCurrency = .TransCurrencyCode Then
                            If (Not .BaseRepExcRate.HasValue) AndAlso (Not .ReportingValue.HasValue) Then
                                .ReportingValue = .TransactionValue
                                .BaseRepOperator = currencyConv.ConversionOperator
                                Return True
                            End If
                        End If

                        If .BaseRepExcRate.HasValue Then
                            currencyConv.ExchangeRate = .BaseRepExcRate
                        Else
                            If baseRepValueExists AndAlso .LocalValue <> 0 AndAlso .ReportingValue <> 0 Then
                                If (currencyConv.ConversionOperator = "/") Then
                                    currencyConv.ExchangeRate = APIUtils.NewRound(.LocalValue / .ReportingValue, 5)
                                Else
                                    currencyConv.ExchangeRate = APIUtils.NewRound(.ReportingValue / .LocalValue, 5)
                                End If
                            End If
                        End If
                        ' A supplied reporting value is kept. Otherwise the local value is
                        ' converted at the chosen rate.
                        If Not baseRepValueExists Then .ReportingValue = currencyConv.ConvertTo(.LocalValue)
                        .BaseRepOperator = currencyConv.ConversionOperator
                        .BaseRepExcRate = currencyConv.ExchangeRate
                    Else
                        '     If reporting value has changed from local value, then we try to zero it and this will break the balances,
                        '     reporting currency = transaction currency can only be used if there is also a value that gets zeroed.
                        If ((.BaseRepExcRate <> 1.0#) And (.BaseRepExcRate IsNot Nothing)) Or ((.ReportingValue <> .LocalValue) And (.ReportingValue IsNot Nothing)) Then
                            AddMessage("ReptAmtNoCurrencyERROR")
                            Return False
                        End If
                        .BaseRepOperator = currencyConv.ConversionOperator
                        .BaseRepExcRate = 1.0#
                    End If
                End If
                Return True
            End With
        End Function
    End Class

End Namespace
