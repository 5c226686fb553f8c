' Applies the same ledger and cap-of-100 rules for non-recoverable VAT as the DetailValidator
' version, on the DetailValidatorNew base. It receives a BusinessDTO and casts it to
' IFinancialTransDetail. Before any check it records both amounts as message parameters, and its
' messages carry no field name.
Imports System.Linq
Imports Prilelia.API.Framework
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Detail
    Public Class ValidateNonRecoverableVATNew
        Inherits DetailValidatorNew

        Protected Overrides Function InternalValidate(financialTransDetail As BusinessDTO) As Boolean
            Dim nljournalDetailDTO As IFinancialTransDetail

            ' The cast throws InvalidCastException if the BusinessDTO does not implement
            ' IFinancialTransDetail.
            nljournalDetailDTO = CType(financialTransDetail, IFinancialTransDetail)
            ' Parameters are set before any check, so every message below gets the currency amount
            ' then the local amount as strings, with an empty string for Nothing. This captures
            ' the local amount before it may be derived.
            MessageParameters = {If(nljournalDetailDTO.CurrNonRecoverableVat IsNot Nothing, nljournalDetailDTO.CurrNonRecoverableVat.ToString, ""),
                                 If(nljournalDetailDTO.LocalNonRecoverableVAT IsNot Nothing, nljournalDetailDTO.LocalNonRecoverableVAT.ToString, "")}.ToList()

            With nljournalDetailDTO
                If .ItemDTO.Batch.ModuleLedger <> ModuleLedgerEnum.Purchase Then
                    If .CurrNonRecoverableVat IsNot Nothing AndAlso .CurrNonRecoverableVat <> 0 Then
                        ' Unlike ValidateNonRecoverableVAT, no field name is passed here.
                        AddMessage("NonRecoverableVATNotPurchase")
                        Return False
                    End If
                Else
                    'if value is entered validate and copy to local if necessary
                    If .CurrNonRecoverableVat IsNot Nothing Then
                        ' Values above 100 fail; exactly 100 passes.
                        If .CurrNonRecoverableVat > 100 Then
                            AddMessage("InvalidNonRecoverableVAT")
                            Return False
                        End If
                        If .LocalNonRecoverableVAT Is Nothing Then
                            ' This derivation needs ItemDTO.AccountBaseCurrConv to be set already.
                            .LocalNonRecoverableVAT = .ItemDTO.AccountBaseCurrConv.Convert(.CurrNonRecoverableVat)
                        ElseIf .LocalNonRecoverableVAT > 100 Then
                            ' A supplied local amount is checked only when a currency amount was
                            ' also given.
                            AddMessage("InvalidLocalNonRecoverableVAT")
                            Return False
                        End If
                    End If
                End If
            End With
            Return True
        End Function
    End Class
End Namespace
