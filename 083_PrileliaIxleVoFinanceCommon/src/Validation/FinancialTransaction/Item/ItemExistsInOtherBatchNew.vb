' Fails an item whose account and item number are already on a batch. The batch found is returned
' by FinanceBatchDAO.ItemExistsOnBatch. It is called with True, whereas the append check passes
' False.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Packages
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
    Public Class ItemExistsInOtherBatchNew : Inherits ItemValidatorNew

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
            ' A non-blank result is the number of the batch holding the item, and it is quoted in
            ' the message.
            Dim existingBatch = FinanceBatchDAO.ItemExistsOnBatch(financialTransItem.Account, financialTransItem.ItemNo, financialTransItem.Batch.BatchNo, True)

            If Not String.IsNullOrWhiteSpace(existingBatch) Then
                AddMessage("ItemExistsOnBatch", financialTransItem.Account, financialTransItem.ItemNo, existingBatch)
                Return False
            End If
            Return True
        End Function

#End Region  ' Protected Overridden Methods

    End Class ' ItemExistsInOtherBatchNew
End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
