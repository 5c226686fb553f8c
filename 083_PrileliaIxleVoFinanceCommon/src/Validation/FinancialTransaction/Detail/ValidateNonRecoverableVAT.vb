' Checks the non-recoverable VAT amount on a detail against its batch's ledger. It also fills in
' the local amount when that is missing. Only Purchase ledger batches may carry a nonzero
' CurrNonRecoverableVat, and on Purchase batches both amounts are capped at 100.
Imports System.Text
Imports Spring.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Types

Namespace Validation.FinancialTransaction.Detail
    Public Class ValidateNonRecoverableVAT
        Inherits DetailValidator

        Protected Overrides Function Validate(financialTransDetail As IFinancialTransDetail) As Boolean
            With financialTransDetail
                ' Outside the Purchase ledger, a Nothing or zero amount passes and any other value
                ' fails.
                If .ItemDTO.Batch.ModuleLedger <> ModuleLedgerEnum.Purchase Then
                    If .CurrNonRecoverableVat IsNot Nothing AndAlso .CurrNonRecoverableVat <> 0 Then
                        AddMessage("NonRecoverableVATNotPurchase", "CurrNonRecoverableVat")
                        Return False
                    End If
                Else
                    'if value is entered validate and copy to local if necessary
                    If .CurrNonRecoverableVat IsNot Nothing Then
                        ' Values above 100 fail; 100 itself passes.
                        If .CurrNonRecoverableVat > 100 Then
                            AddMessage("InvalidNonRecoverableVAT")
                            Return False
                        End If
                        If .LocalNonRecoverableVAT Is Nothing Then
                            ' Deriving the local amount needs ItemDTO.AccountBaseCurrConv to be
                            ' set already.
                            .LocalNonRecoverableVAT = .ItemDTO.AccountBaseCurrConv.Convert(.CurrNonRecoverableVat)
                        ' A supplied local amount is checked against the same cap of 100. It is
                        ' not checked at all when CurrNonRecoverableVat is Nothing.
                        ElseIf .LocalNonRecoverableVAT > 100 Then
                            AddMessage("InvalidLocalNonRecoverableVAT", "LocalNonRecoverableVAT")
                            Return False
                        End If
                    End If
                End If
            End With
            Return True
        End Function
    End Class
End Namespace
