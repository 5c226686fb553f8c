' Sets the item's account-to-base currency conversion. A blank account currency is replaced by the
' configured base currency and given a no-conversion object. Otherwise a conversion is built for
' that currency at the item's effective date, period and year. A CurrencyConversionException
' becomes a message and a False result.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common

Namespace Validation.FinancialTransaction.Item
    Public Class AccountBaseCurrency
        Inherits ItemValidator


#Region " Properties "
        Public Property CurrencyFactory As ICurrencyFactory

#End Region

#Region " Methods "

        Protected Overloads Overrides Function Validate(ByVal transItem As IFinancialTransItem) As Boolean
            With transItem
                Try
                    If String.IsNullOrWhiteSpace(.AccountCurrency) Then
                        ' The base currency is written back to the item first, so the
                        ' no-conversion object is created from the value the item now holds.
                        .AccountCurrency = SageConfig.GetString("BASECURR")
                        .AccountBaseCurrConv = CurrencyFactory.CreateNoConversion(.AccountCurrency)
                    Else
                        .AccountBaseCurrConv = CurrencyFactory.Create(.AccountCurrency, .EffectiveDate, .TransPeriod, .TransYear)
                    End If
                Catch ex As CurrencyConversionException
                    ' The message key is the exception's type name with "Exception" removed, so a
                    ' CurrencyConversionException gives "CurrencyConversion".
                    Dim messageName = Replace(ex.GetType().Name, "Exception", "")
                    AddMessage(messageName, New String(3) {"AccountCurrency", "EffectiveDate", "TransPeriod", "TransYear"})
                    Return False
                Catch ex As Exception
                    Throw
                End Try
            End With
            Return True

        End Function

#End Region

    End Class
End Namespace
