' Extends the account base-currency check for PL invoices. Once the inherited check passes, a
' positive CurrencyRate on the invoice replaces the exchange rate of its AccountBaseCurrConv. A
' CurrencyConversionException becomes a message keyed by the exception's type name with
' "Exception" removed, taking account currency, effective date, period and year as arguments.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
    Public Class InvoiceAccountBaseCurrency
        Inherits AccountBaseCurrencyNew

        Protected Overrides Function InternalValidate(transItem As Prilelia.DTO.Base.BusinessDTO) As Boolean
            Dim finItem As IFinancialTransItem = transItem
            'overriden to allow for key field population on finItem
            Try
                With DirectCast(finItem, PLInvoiceDTO)
                    If Not MyBase.InternalValidate(finItem) Then Return False
                    If .CurrencyRate > 0 AndAlso .CurrencyRate IsNot Nothing Then
                        .AccountBaseCurrConv.ExchangeRate = .CurrencyRate

                    End If
                End With
            Catch ex As CurrencyConversionException
                ' For example, CurrencyConversionException itself yields the key
                ' CurrencyConversion.
                Dim ex2Key As String = Replace(ex.GetType.Name, "Exception", "")
                AddMessage(ex2Key, {finItem.AccountCurrency, CStr(finItem.EffectiveDate), finItem.TransPeriod, finItem.TransYear})
                Return False
            Catch
                Throw
            End Try
            Return True

        End Function

    End Class
End Namespace
