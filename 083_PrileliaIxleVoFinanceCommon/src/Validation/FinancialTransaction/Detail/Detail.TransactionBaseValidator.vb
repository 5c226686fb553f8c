' Settles the currency fields of a journal detail line. A line in a non-base transaction currency
' needs ProjectConfig.DA0659 and gets a conversion from CurrencyFactory. Its exchange rate is
' either derived from both supplied values, or taken from the conversion and used to fill the
' missing value; a non-positive rate fails. A base-currency line gets a rate of 1 and equal
' transaction and local values. In both branches RevalueStat defaults to O.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.API.Framework

Namespace Validation.FinancialTransaction.Detail
    Public Class TransactionBaseValidatorNew
        Inherits DetailValidatorNew

        ''' <summary>
        ''' Must be assigned before validation, because both branches call Create on it.
        ''' </summary>
        Private _CurrencyFactory As ICurrencyFactory

        Public Property CurrencyFactory() As ICurrencyFactory
            Get
                Return _CurrencyFactory
            End Get
            Set(ByVal value As ICurrencyFactory)
                _CurrencyFactory = value
            End Set
        End Property

        Protected Overrides Function InternalValidate(ByVal nljournalDetail As Prilelia.DTO.Base.BusinessDTO) As Boolean
            ' Only NLJournalDetailDTO is accepted; DirectCast throws for any other detail type.
            Dim baseDetail_ = DirectCast(nljournalDetail, NLJournalDetailDTO)

            With baseDetail_
                ' Having none of the three values is a hard error: an exception escapes instead of
                ' a message being added.
                If .TransactionValue Is Nothing AndAlso .CurrencyValue Is Nothing _
                    AndAlso .LocalValue Is Nothing Then
                    Throw New Spring.Validation.ValidationException("Neither currency or local value supplied")
                End If
                ' A blank code or the NLBASECURR code sends the line to the base-currency branch
                ' instead.
                If Not String.IsNullOrWhiteSpace(.TransCurrencyCode) _
                    AndAlso .TransCurrencyCode <> SageConfig.GetString("NLBASECURR") Then

                    If Not ProjectConfig.DA0659 Then
                        AddMessage("TransactionCurrencyWithoutDA0659")
                        Return False
                    End If

                    If String.IsNullOrWhiteSpace(.TransCurrencyType) Then
                        .TransCurrencyType = SageConfig.GetString("NLCURRTYPE")
                    End If
                    ' The conversion uses the item's own year and period together with the
                    ' journal's Dated value.
                    .TransBaseCurrConv = CurrencyFactory.Create(.ItemDTO.TransYear, .TransCurrencyCode, .TransCurrencyType, _
                                                                        baseDetail_.NLJournalDTO.Dated, .ItemDTO.TransPeriod)
                    .TransBaseOperator = .TransBaseCurrConv.ConversionOperator

                    ' With both values supplied the rate follows from them, so a supplied rate as
                    ' well would conflict and is refused.
                    If .LocalValue IsNot Nothing AndAlso .TransactionValue IsNot Nothing Then
                        If .TransBaseExcRate IsNot Nothing Then
                            AddMessage("ExchangeRateOrValues")
                            Return False
                        End If

                        ' Example: TransactionValue 120 and LocalValue 100 give 1.2 with operator
                        ' /; with any other operator they give 100/120, rounded to 0.83333.
                        If .TransBaseCurrConv.ConversionOperator = "/" Then
                            baseDetail_.TransBaseExcRate = APIUtils.NewRound(.TransactionValue / .LocalValue, 5)
                        Else

                            baseDetail_.TransBaseExcRate = APIUtils.NewRound(.LocalValue / .TransactionValue, 5)
                        End If

                    Else
                        ' A supplied rate overrides the conversion's own, so the ConvertTo or
                        ' Convert call below uses it.
                        If .TransBaseExcRate Is Nothing Then
                            .TransBaseExcRate = .TransBaseCurrConv.ExchangeRate
                        Else
                            .TransBaseCurrConv.ExchangeRate = .TransBaseExcRate
                        End If

                        If .LocalValue IsNot Nothing Then
                            .TransactionValue = .TransBaseCurrConv.ConvertTo(.LocalValue)
                        Else
                            .LocalValue = .TransBaseCurrConv.Convert(.TransactionValue)
                        End If
                    End If

                    ' A rate of zero or below fails.
                    If baseDetail_.TransBaseExcRate <= 0 Then
                        AddMessage("InvalidTransBaseExcRate")
                        Return False
                    End If

                    .TransBaseOperator = .TransBaseCurrConv.ConversionOperator
                    baseDetail_.TransBaseFreqInd = .TransBaseCurrConv.Frequency

                Else
                    If String.IsNullOrWhiteSpace(.TransCurrencyType) Then
                        .TransCurrencyType = SageConfig.GetString("NLCURRTYPE")
                    End If
                    .TransCurrencyCode = SageConfig.GetString("NLBASECURR")
                    ' Unlike the foreign-currency branch, year and period come from NLYEAR and
                    ' NLPERIOD rather than from the item.
                    .TransBaseCurrConv = CurrencyFactory.Create(SageConfig.GetString("NLYEAR"), .TransCurrencyCode, .TransCurrencyType, _
                                                                     baseDetail_.NLJournalDTO.Dated, SageConfig.GetString("NLPERIOD"))
                    If ProjectConfig.DA0659 Then
                        .TransBaseOperator = .TransBaseCurrConv.ConversionOperator
                    Else
                        .TransBaseOperator = "/"
                    End If
                    ' If both values were supplied, LocalValue is overwritten: TransactionValue 50
                    ' and LocalValue 60 leave both at 50.
                    If .TransactionValue Is Nothing Then
                        .TransactionValue = .LocalValue
                    Else
                        .LocalValue = .TransactionValue
                    End If
                    baseDetail_.TransBaseExcRate = 1D
                    baseDetail_.TransBaseFreqInd = .TransBaseCurrConv.Frequency
                End If

                If String.IsNullOrWhiteSpace(baseDetail_.RevalueStat) Then
                    baseDetail_.RevalueStat = "O"
                End If

            End With
            Return True
        End Function

    End Class

End Namespace
