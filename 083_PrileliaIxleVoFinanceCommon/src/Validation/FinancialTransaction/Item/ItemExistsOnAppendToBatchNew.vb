' Blocks adding an item to an existing batch in Append mode when the account and item number are
' already on that batch. The other mode has no effect here.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Packages
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
    Public Class ItemExistsOnAppendToBatchNew : Inherits ItemValidatorNew

#Region "   Public Properties    "

        Public Property FinanceBatchDAO As IFinanceBatchDAO

        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "   Protected Overridden Methods    "

        Protected Overrides Function InternalValidate(finItem As BusinessDTO) As Boolean
            Dim financialTransItem = CType(finItem, IFinancialTransItem)

            ' Set before the check, so the account, item and batch number are available as message
            ' parameters even when validation passes.
            MessageParameters = New List(Of String) From {financialTransItem.Account, financialTransItem.ItemNo, financialTransItem.Batch.BatchNo}

            With financialTransItem
                ' And evaluates both sides. An item passes when its batch is new or the action is
                ' not Append.
                If .Batch.IsExist And .Batch.RecordExistsAction = RecordExistsAction.Append Then

                    ' The False flag differs from the other-batch check. Any non-blank result
                    ' fails the item, but the message quotes the item's own batch number, not the
                    ' returned value.
                    Dim existInBatchNumber = FinanceBatchDAO.ItemExistsOnBatch(.Account, .ItemNo, .Batch.BatchNo, False)

                    If Not String.IsNullOrWhiteSpace(existInBatchNumber) Then
                        AddMessage("ItemExistsOnAppendToBatch", .Account, .ItemNo, .Batch.BatchNo)
                        Return False
                    End If
                End If
            End With

            Return True
        End Function

#End Region  ' Protected Overridden Methods

    End Class ' ItemExistsOnAppendToBatchNew
End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
