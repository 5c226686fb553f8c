' Extends the base batch-existence check. For a batch with a number, it sets RecordExistsAction to
' Amend and runs the base check. It then reads the batch's record through the injected PLBataudDAO
' and rejects statuses "P" and "D", each with its own message. A blank batch number skips every
' check and passes.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Batch
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.API.Common

Namespace Validation.Batch
Public Class PLBatchAuditCheck
    'Open batch and Deleted batch check'
    Inherits BatchExistsNew

    Public Property PLBataudDAO As IPLBataudDAO

    Protected Overrides Function InternalValidate(objectToValidate As Prilelia.DTO.Base.BusinessDTO) As Boolean
        Dim plBatch = DirectCast(objectToValidate, PL.PLInvoiceBatchDTO)
        Dim returnValue As Boolean = True

        If String.IsNullOrWhiteSpace(plBatch.BatchNo) = False Then
            ' This is set before the base check runs, on every numbered batch.
            plBatch.RecordExistsAction = Common.Types.RecordExistsAction.Amend

            returnValue = MyBase.InternalValidate(plBatch)

            Dim plbataud = PLBataudDAO.GetData(plBatch.BatchNo)

            If plbataud IsNot Nothing Then
                ' Other statuses, or no record at all, leave the base result unchanged. This step
                ' can only turn a passing result into a failure, never the other way round.
                Select Case plbataud.Batchstat
                    Case "P"
                        AddMessage("PLBatchExist.BatchPosted")
                        returnValue = False
                    Case "D"
                        AddMessage("PLBatchExist.BatchDeleted")
                        returnValue = False
                End Select
            End If
        End If

        Return returnValue
    End Function
End Class
End Namespace
