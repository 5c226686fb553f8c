' Sets the item's account currency conversion and recomputes its user totals from the detail
' lines. It also rounds each line's values. Every item passes.
Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
    Public Class SetDownloadedBaseCurrConvNew : Inherits ItemValidatorNew

#Region "   Public Properties    "

        Public Property CurrencyFactory As ICurrencyFactory
#End Region

#Region "   Protected Overrides Methods Methods    "

        ''' <summary>
        ''' Converts one currency another
        ''' </summary>
        ''' <param name="transItem"></param>
        ''' <returns></returns>
        Protected Overrides Function InternalValidate(transItem As BusinessDTO) As Boolean
            Dim financialTransaction = CType(transItem, IFinancialTransItem)

            With financialTransaction
                ' The conversion is built from the account currency and the current effective
                ' date, period and year. Its DecimalPlaces drives all currency rounding below.
                .AccountBaseCurrConv = CurrencyFactoryCreate(financialTransaction)
                ' Totals are reset first so running the validator again does not add the lines
                ' twice.
                .UserItemTotal = 0
                .UserItemVATTotal = 0

                ' "V" lines add to the VAT total. Every line except "R" adds to the item total, so
                ' VAT counts in both. Lines G 100, V 20 and R 5 give a total of 120 and VAT of 20.
                ' Each running sum is rounded at every step, and a line with no CurrencyValue
                ' throws.
                For Each detail As IFinancialTransDetail In .Details
                    If detail.GoodsVATIndicator = "V" Then
                        ' Round the total
                        .UserItemVATTotal = APIUtils.NewRound((.UserItemVATTotal + detail.CurrencyValue).Value, .AccountBaseCurrConv.DecimalPlaces)
                    End If

                    If detail.GoodsVATIndicator <> "R" Then
                        ' Round the total
                        .UserItemTotal = APIUtils.NewRound((.UserItemTotal + detail.CurrencyValue).Value, .AccountBaseCurrConv.DecimalPlaces)
                    End If

                    ' Local values round to the LocDp setting, while currency and transaction
                    ' values use the conversion's decimal places. A missing TransactionValue
                    ' becomes 0.
                    detail.LocalValue = APIUtils.NewRound(detail.LocalValue.Value, SageConfig.LocDp())
                    detail.CurrencyValue = APIUtils.NewRound(detail.CurrencyValue.Value, financialTransaction.AccountBaseCurrConv.DecimalPlaces)
                    detail.TransactionValue = If(detail.TransactionValue.HasValue, APIUtils.NewRound(detail.TransactionValue.Value, financialTransaction.AccountBaseCurrConv.DecimalPlaces), 0)
                Next
            End With
            Return True
        End Function

        ''' <summary>
        ''' Overridable, so a subclass can supply the conversion another way.
        ''' </summary>
        Protected Overridable Function CurrencyFactoryCreate(financialTransItem As IFinancialTransItem) As CurrencyConvDTO
            Return CurrencyFactory.Create(financialTransItem.AccountCurrency, CType(financialTransItem, IFinancialTransEffectiveDate).EffectiveDate, CType(financialTransItem, IFinancialTransEffectiveDate).TransPeriod, CType(financialTransItem, IFinancialTransEffectiveDate).TransYear)
        End Function

#End Region  ' Protected Overrides Methods

    End Class ' SetDownloadedBaseCurrConvNew

End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
