' Cash book versions of two invoice-default steps. A blank account currency takes NLBASECURR from
' configuration. Blank analysis codes take the matching analysis values from the batch's bank
' record. The analysis step needs the item's CBBatchDTO and its CBBankDTO set beforehand and
' throws otherwise; BankValidator is what sets CBBankDTO on a batch.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.CashItem

    Public Class SetDefaultValues
        Inherits SetInvoiceDefaults

        Protected Overrides Sub SetCurrency(transItem As Finance.Types.Financial.IFinancialTransItem)
            With transItem
                '''' Set defaults from Policies
                ' v8, with accounts coming from header
                If String.IsNullOrWhiteSpace(.AccountCurrency) Then
                    .AccountCurrency = SageConfig.GetString("NLBASECURR")
                End If
            End With
        End Sub


        Protected Overrides Sub SetAnalysisCodes(transItem As Finance.Types.Financial.IFinancialTransItem, accountBaseDTO As AccountBaseDTO)
            Dim transItemCB As CBItemDTO = DirectCast(transItem, CBItemDTO)
            ' Throws MethodInvocationException rather than leaving the codes unset.
            If transItemCB.CBBatchDTO Is Nothing OrElse transItemCB.CBBatchDTO.CBBankDTO Is Nothing Then
                Throw New Spring.Core.MethodInvocationException("SetDefaultValues called without batch or bank details set")
            End If

            '' Set Analysis Values from Batch
            If String.IsNullOrWhiteSpace(transItemCB.AnalysisCodes.Code1) Then
                transItemCB.AnalysisCodes.Code1 = transItemCB.CBBatchDTO.CBBankDTO.Analysis1
            End If

            If String.IsNullOrWhiteSpace(transItemCB.AnalysisCodes.Code2) Then
                transItemCB.AnalysisCodes.Code2 = transItemCB.CBBatchDTO.CBBankDTO.Analysis2
            End If

            If String.IsNullOrWhiteSpace(transItemCB.AnalysisCodes.Code3) Then
                transItemCB.AnalysisCodes.Code3 = transItemCB.CBBatchDTO.CBBankDTO.Analysis3
            End If
        End Sub
    End Class
End Namespace
