' Recomputes a batch's ItemsTotal from its items' ItemTotal values and rounds it to the LocDp
' places in the configuration.
Imports Prilelia.API.Framework
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.PostItems
    Public Class BatchTotals
        Inherits PostBatchValidatorNew

        Protected Overrides Function InternalValidate(financialBat As Prilelia.DTO.Base.BusinessDTO) As Boolean
            Dim financialBatch As IFinancialBatch
            financialBatch = financialBat
            ' Resetting to zero first keeps a repeat run from adding onto an earlier total.
            financialBatch.ItemsTotal = 0
            For Each f As IFinancialTransItem In financialBatch.Items
                financialBatch.ItemsTotal += f.ItemTotal
                ' The running total is rounded after each addition, not once at the end.
                financialBatch.ItemsTotal = Prilelia.API.Framework.APIUtils.NewRound(financialBatch.ItemsTotal, Me.SageConfig.LocDp)
            Next
            Return True
        End Function

    End Class
End Namespace
