' Resolves the account currency the same way as AccountBaseCurrency, but in the ItemValidatorNew
' pipeline. A blank currency becomes the configured base currency with a no-conversion object;
' otherwise a dated conversion is created. A conversion failure produces a message whose arguments
' are the item's actual values, not field names.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item

    Public Class AccountBaseCurrencyNew
        Inherits ItemValidatorNew

        Public Property CurrencyFactory As ICurrencyFactory

        Protected Overrides Function InternalValidate(transItem As BusinessDTO) As Boolean
            Dim financialTransItem = CType(transItem, IFinancialTransItem)
            Try
                If String.IsNullOrWhiteSpace(financialTransItem.AccountCurrency) Then
                    financialTransItem.AccountCurrency = SageConfig.GetString("BASECURR")
                    financialTransItem.AccountBaseCurrConv = CurrencyFactory.CreateNoConversion(financialTransItem.AccountCurrency)
                Else
                    financialTransItem.AccountBaseCurrConv = CurrencyFactory.Create(financialTransItem.AccountCurrency,
                                                            financialTransItem.EffectiveDate, financialTransItem.TransPeriod, financialTransItem.TransYear)
                End If
            Catch ex As CurrencyConversionException
                Dim messageName = Replace(ex.GetType().Name, "Exception", "")
                ' The arguments are the currency, the effective date as text (or an empty string
                ' when it has no value), the period and the year. CStr formats the date using the
                ' current culture.
                AddMessage(messageName, financialTransItem.AccountCurrency, If(financialTransItem.EffectiveDate.HasValue, CStr(financialTransItem.EffectiveDate.Value), String.Empty), financialTransItem.TransPeriod, financialTransItem.TransYear)
                Return False
            Catch ex As Exception
                Throw
            End Try
            Return True

        End Function

    End Class

End Namespace
