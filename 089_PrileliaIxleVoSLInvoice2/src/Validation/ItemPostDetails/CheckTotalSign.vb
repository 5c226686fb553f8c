' Rejects a sales invoice item with a negative total unless its batch belongs to the purchase
' ledger.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common


Namespace Validation.ItemPostDetails

    Public Class CheckTotalSign
        Inherits SEDTOValidatorNew(Of SLInvoiceDTO)

        Protected Overrides Function InternalValidate(ByVal slItem As SLInvoiceDTO) As Boolean

            Me.MessageParameters = New List(Of String)() From {"SourceID", "Account", "ItemNo"}

            With slItem
                ' And evaluates both sides, so Batch must be set even for non-negative totals; a
                ' total of -10 on an SL batch fails, a total of 0 passes.
                If .ItemTotal < 0 And .Batch.ModuleLedger <> ModuleLedgerEnum.Purchase Then
                    AddMessage("TotalErrorNegativeValues")
                    Return False
                End If
            End With
            Return True
        End Function


    End Class

End Namespace
