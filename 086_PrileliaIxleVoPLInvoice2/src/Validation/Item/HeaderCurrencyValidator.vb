Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Common.Cache
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace Validation.Item
    ''' <summary>
    ''' Checks a PL invoice header's currency rules, and as a side effect always fills the invoice's
    ''' AccountBaseCurrConv from CurrencyFactory before the result is known.
    ''' </summary>
    <Serializable()>
    Public Class HeaderCurrencyValidator
        Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

        'Injected
        Private _CECurrencyDAO As ICECurrencyDAO
        ''' <summary>
        ''' CurrencyFactory must be assigned before validation runs, since InternalValidate calls it
        ''' for every invoice in both branches.
        ''' </summary>
        Private _CurrencyFactory As ICurrencyFactory

        Public Property CECurrencyDAO As ICECurrencyDAO
            Get
                Return _CECurrencyDAO
            End Get
            Set(value As ICECurrencyDAO)
                _CECurrencyDAO = value
            End Set
        End Property

        Public Property CurrencyFactory As ICurrencyFactory
            Get
                Return _CurrencyFactory
            End Get
            Set(value As ICurrencyFactory)
                _CurrencyFactory = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True unless the rate check fails; a failure is signalled both by the False
        ''' result and by the message key added through AddMessage.
        ''' </summary>
        Protected Overrides Function InternalValidate(plInvoice As PLInvoiceDTO) As Boolean
            Dim result As Boolean = True
            Dim cecurrencyConvDTO As CurrencyConvDTO

            cecurrencyConvDTO = New CurrencyConvDTO

            With plInvoice
                ' With an account currency, the conversion comes from the effective date, period
                ' and year.
                If Not String.IsNullOrWhiteSpace(.AccountCurrency) Then
                    .AccountBaseCurrConv = CurrencyFactory.Create(.AccountCurrency, .EffectiveDate,
                                                       .TransPeriod, .TransYear)
                Else
                    ' The conversion is assigned even when the rate check below fails.
                    .AccountBaseCurrConv = CurrencyFactory.CreateNoConversion
                    ' Without a currency only a missing rate or exactly 1.0 is allowed. For
                    ' example, 1.25 fails.
                    If .CurrencyRate.HasValue AndAlso .CurrencyRate <> 1.0 Then
                        ' Reached only when the currency is empty or whitespace-only, such as "
                        ' ", and a rate is present that differs from 1.0.
                        Me.AddMessage("HeaderCurrencyValidator.RateWithoutCurrency")
                        result = False
                    End If
                End If
            End With

            ' An invoice with no currency and no rate passes with a no-conversion setting.
            Return result
        End Function

    End Class
End Namespace
