' Runs the same duplicate-item lookup as ItemExistsInOtherBatch, but with the flag False and only
' when the item's batch already exists and is being appended to. A non-blank batch number from
' FinanceBatchDAO.ItemExistsOnBatch fails the item and is quoted in the message. New batches and
' other record-exists actions always pass.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class ItemExistsOnAppendToBatch
    Inherits ItemValidator

    Private _FinanceBatchDAO As IFinanceBatchDAO
    Public Property FinanceBatchDAO As IFinanceBatchDAO
        Get
            Return _FinanceBatchDAO
        End Get
        Set(ByVal Value As IFinanceBatchDAO)
            _FinanceBatchDAO = Value
        End Set
    End Property

    Protected Overrides Function Validate(ByVal finItem As IFinancialTransItem) As Boolean
        With finItem
            ' Non-short-circuit And is used, so both batch properties are read even when IsExist
            ' is False.
            If .Batch.IsExist And .Batch.RecordExistsAction = RecordExistsAction.Append Then
                Dim batchNo As String
                batchNo = FinanceBatchDAO.ItemExistsOnBatch(.Account, .ItemNo, .Batch.BatchNo, False)
                If Not String.IsNullOrWhiteSpace(batchNo) Then
                    AddMessage("ItemExistsOnAppendToBatch", API.Framework.APIUtils.Literal(batchNo))
                    Return False
                End If
            End If
        End With
        Return True
    End Function

    Protected Overrides ReadOnly Property BaseProperties As String()
        Get
            Return {"Account", "ItemNo"}
        End Get
    End Property

End Class
End Namespace
