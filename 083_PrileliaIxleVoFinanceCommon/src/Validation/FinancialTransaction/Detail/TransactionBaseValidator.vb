' Fills in the currency fields of one journal detail in place, choosing a foreign-currency path or
' a base-currency path by comparing TransCurrencyCode with the configured NLBASECURR code. Both
' paths build a conversion object through CurrencyFactory. They then derive whichever of
' TransactionValue, LocalValue and TransBaseExcRate was not supplied, and copy the converter's
' operator and frequency onto the detail. CurrencyFactory must be set before Validate runs. The
' detail must really be an NLJournalDetailDTO, and RevalueStat is defaulted last on both
' successful paths.
Imports System.Text

Imports Spring.Validation

Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.Currency
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.FinancialTransaction.Detail

    Public Class TransactionBaseValidator
        Inherits DetailValidator

        Public Property CurrencyFactory() As ICurrencyFactory

        Protected Overrides Function Validate(nljournalDetail As IFinancialTransDetail) As Boolean
            ' CType throws InvalidCastException for any IFinancialTransDetail that is not an
            ' NLJournalDetailDTO.
            Dim journalDetail = CType(nljournalDetail, NLJournalDetailDTO)
            With journalDetail
                '' Need to either have a transaction or local value
                If .TransactionValue Is Nothing AndAlso .CurrencyValue Is Nothing AndAlso .LocalValue Is Nothing Then
                    ' This throws instead of calling AddMessage and returning False, so the caller
                    ' gets an exception rather than a failed result.
                    Throw New ValidationException("Neither currency or local value supplied")
                End If

                ''Is a Currency Transaction?
                If Not String.IsNullOrWhiteSpace(.TransCurrencyCode) _
                    AndAlso .TransCurrencyCode <> SageConfig.GetString("NLBASECURR") Then

                    ' A foreign currency is accepted only when ProjectConfig.DA0659 is on;
                    ' otherwise validation fails before any value is changed.
                    If Not ProjectConfig.DA0659 Then
                        AddMessage("TransactionCurrencyWithoutDA0659")
                        ''' Error
                        Return False
                    End If

                    If String.IsNullOrWhiteSpace(.TransCurrencyType) Then
                        .TransCurrencyType = SageConfig.GetString("NLCURRTYPE")
                    End If
                    ' The converter uses the item's own TransYear and TransPeriod and the
                    ' journal's Dated value; the base-currency path below uses the configured
                    ' NLYEAR and NLPERIOD instead.
                    .TransBaseCurrConv = CurrencyFactory.Create(.ItemDTO.TransYear, .TransCurrencyCode, .TransCurrencyType, journalDetail.NLJournalDTO.Dated, .ItemDTO.TransPeriod)
                    .TransBaseOperator = .TransBaseCurrConv.ConversionOperator

                    '' Ensure rate & values
                    If .LocalValue IsNot Nothing AndAlso .TransactionValue IsNot Nothing Then
                        ' With both values supplied the rate is derived from them, so a supplied
                        ' rate as well would conflict and is rejected.
                        If .TransBaseExcRate IsNot Nothing Then
                            AddMessage("ExchangeRateOrValues")
                            Return False
                        ElseIf .TransBaseCurrConv.ConversionOperator = "/" Then
                            ' Example: TransactionValue 120 and LocalValue 100 give a rate of 1.2
                            ' here, rounded to 5 places; the other operator gives 100/120 =
                            ' 0.83333.
                            .TransBaseExcRate = APIUtils.NewRound(.TransactionValue / .LocalValue, 5)
                        Else
                            .TransBaseExcRate = APIUtils.NewRound(.LocalValue / .TransactionValue, 5)
                        End If
                    Else
                        If .TransBaseExcRate IsNot Nothing Then
                            ' A supplied rate overrides the converter's own rate, so the Convert
                            ' or ConvertTo call below uses it.
                            .TransBaseCurrConv.ExchangeRate = CDbl(.TransBaseExcRate)
                        Else
                            .TransBaseExcRate = .TransBaseCurrConv.ExchangeRate
                        End If

                        ' ConvertTo goes from local to transaction value and Convert goes the
                        ' other way, so whichever value was supplied is kept and the other is
                        ' derived.
                        If .LocalValue IsNot Nothing Then
                            .TransactionValue = .TransBaseCurrConv.ConvertTo(.LocalValue)
                        Else
                            .LocalValue = .TransBaseCurrConv.Convert(.TransactionValue)
                        End If
                    End If

                    '' Validate the rate
                    If .TransBaseExcRate <= 0 Then
                        ' This rejects a supplied or derived rate of zero or below.
                        AddMessage("InvalidTransBaseExcRate")
                        Return False
                    End If
                    .TransBaseOperator = .TransBaseCurrConv.ConversionOperator
                    .TransBaseFreqInd = .TransBaseCurrConv.Frequency
                Else
                    '' No Foreign Currency
                    If String.IsNullOrWhiteSpace(.TransCurrencyType) Then
                        .TransCurrencyType = SageConfig.GetString("NLCURRTYPE")
                    End If
                    ' The code is overwritten with the base currency, so a blank TransCurrencyCode
                    ' ends up holding it.
                    .TransCurrencyCode = SageConfig.GetString("NLBASECURR")
                    .TransBaseCurrConv = CurrencyFactory.Create(SageConfig.GetString("NLYEAR"), .TransCurrencyCode, .TransCurrencyType,
                        journalDetail.NLJournalDTO.Dated, SageConfig.GetString("NLPERIOD"))
                    If ProjectConfig.DA0659 Then
                        .TransBaseOperator = .TransBaseCurrConv.ConversionOperator
                    Else
                        ' Without DA0659 the operator is fixed as "/" rather than taken from the
                        ' converter.
                        .TransBaseOperator = "/"
                    End If

                    ' The two values are mirrored at rate 1; when both were supplied,
                    ' TransactionValue wins and overwrites LocalValue.
                    If .TransactionValue Is Nothing Then
                        .TransactionValue = .LocalValue
                    Else
                        .LocalValue = .TransactionValue
                    End If
                    .TransBaseExcRate = 1
                    .TransBaseFreqInd = .TransBaseCurrConv.Frequency
                End If
                If String.IsNullOrWhiteSpace(.RevalueStat) Then
                    ' RevalueStat defaults to "O" only when it is blank, on both currency paths.
                    .RevalueStat = "O"
                End If
            End With
            Return True
        End Function

    End Class
End Namespace
