' Fails an item when FinanceBatchDAO.ItemExistsOnBatch, given the item's account, item number and
' current batch number with the flag True, returns a batch number. That number is quoted in the
' message. The check runs for every item, whatever the state of its batch.
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class ItemExistsInOtherBatch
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
            Dim batchNo As String
            batchNo = FinanceBatchDAO.ItemExistsOnBatch(.Account, .ItemNo, .Batch.BatchNo, True)
            If Not String.IsNullOrWhiteSpace(batchNo) Then
                AddMessage("ItemExistsOnBatch", API.Framework.APIUtils.Literal(batchNo))
                Return False
            End If
        End With
        Return True
    End Function

    Protected Overrides ReadOnly Property BaseProperties As String()
        Get
            ' Messages are tied to Account and ItemNo, the two keys of the lookup.
            Return {"Account", "ItemNo"}
        End Get
    End Property

End Class
End Namespace
