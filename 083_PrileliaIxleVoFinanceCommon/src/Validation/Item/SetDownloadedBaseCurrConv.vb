' Attaches the account-currency conversion to a transaction item, recomputes its user totals from
' the detail lines and rounds each line's values. The conversion comes from CurrencyFactory using
' the item's currency, effective date, period and year, so those must be settled before this runs.
' The validator never fails.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class SetDownloadedBaseCurrConv
    Inherits ItemValidator

    Private _CurrencyFactory As ICurrencyFactory

    Public Property CurrencyFactory As ICurrencyFactory
        Get
            Return _CurrencyFactory
        End Get
        Set(ByVal Value As ICurrencyFactory)
            _CurrencyFactory = Value
        End Set
    End Property

    Protected Overrides Function Validate(ByVal transItem As IFinancialTransItem) As Boolean

        'Get currency for batch and transaction
        With transItem
            .AccountBaseCurrConv = CurrencyFactoryCreate(transItem)
            ' Totals restart at zero so that repeated runs do not accumulate.
            .UserItemTotal = 0
            .UserItemVATTotal = 0
            'VAT AND NON GOODSVAT
            For Each detail As IFinancialTransDetail In .Details
                'VAT
                If detail.GoodsVATIndicator = "V" Then
                    .UserItemVATTotal = APIUtils.NewRound(.UserItemVATTotal + detail.CurrencyValue, .AccountBaseCurrConv.DecimalPlaces)
                End If

                'NON GOODSVAT
                If detail.GoodsVATIndicator <> "R" Then
                    .UserItemTotal = APIUtils.NewRound(.UserItemTotal + detail.CurrencyValue, .AccountBaseCurrConv.DecimalPlaces)
                End If

                With detail
                    ' Lines are rounded only after being summed, so the totals use the unrounded
                    ' CurrencyValue. Local values round to the configured local decimals rather
                    ' than the currency's.
                    .LocalValue = APIUtils.NewRound(.LocalValue, SageConfig.LocDp)
                    .CurrencyValue = APIUtils.NewRound(.CurrencyValue, transItem.AccountBaseCurrConv.DecimalPlaces)
                    .TransactionValue = APIUtils.NewRound(.TransactionValue, transItem.AccountBaseCurrConv.DecimalPlaces)
                End With
            Next
        End With
        Return True

    End Function

    Protected Overridable Function CurrencyFactoryCreate(ByVal financialTransItem As IFinancialTransItem) As CurrencyConvDTO
        Return CurrencyFactory.Create(financialTransItem.AccountCurrency, _
                                      financialTransItem.EffectiveDate, _
                                      financialTransItem.TransPeriod, _
                                      financialTransItem.TransYear)
    End Function


End Class
End Namespace
