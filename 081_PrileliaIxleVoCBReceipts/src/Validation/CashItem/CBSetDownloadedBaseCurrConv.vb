Imports Prilelia.IxleVo.Finance.Common.Data.CB
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Common.Validation.Item
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.CashItem

    ''' <remarks>
    ''' Applied to CashItems otherwise the currency is not set as cash batch
    ''' does not specify a currency code
    ''' </remarks>
    Public Class CBSetDownloadedBaseCurrConv
        Inherits SetDownloadedBaseCurrConv

        Public Property CBBankDAO As ICBBankDAO

        ''' <summary>
        ''' Current implementation picks up the bank currency by going back to
        ''' the bank dao before creating the currency conversion.
        ''' </summary>
        Protected Overrides Function CurrencyFactoryCreate(financialTransItem As IFinancialTransItem) As CurrencyConvDTO
            ' Reloads the bank record using the batch account as it stands, replacing any
            ' CBBankDTO already attached. If the lookup returns Nothing, reading Currency on the
            ' next line throws.
            CType(financialTransItem.Batch, CBBatchDTO).CBBankDTO = CBBankDAO.GetData(CType(financialTransItem.Batch, CBBatchDTO).Account)
            ' The rate is built from the bank currency and the item's effective date, period and
            ' year.
            Return CurrencyFactory.Create(CType(financialTransItem.Batch, CBBatchDTO).CBBankDTO.Currency, financialTransItem.EffectiveDate, financialTransItem.TransPeriod, financialTransItem.TransYear)
        End Function

    End Class

End Namespace
