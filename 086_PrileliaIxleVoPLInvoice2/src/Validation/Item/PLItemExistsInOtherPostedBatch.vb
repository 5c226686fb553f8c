' Rejects a transaction item when the DAO's ItemExistInPLItemM reports a match for its account and
' item number. It adds ItemExistsOnPostedList with both values, and IsCritical is True.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item

    Public Class PLItemExistsInOtherPostedBatch
        Inherits ItemValidatorNew

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property PLInvoiceBatchDAO As IPLInvoiceBatchDAO

        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return True
            End Get
        End Property


        Protected Overrides Function InternalValidate(ByVal finItem As BusinessDTO) As Boolean
            ' The implicit conversion means an item that does not implement IFinancialTransItem
            ' raises a cast exception rather than a message.
            Dim trans As IFinancialTransItem = finItem

            If (PLInvoiceBatchDAO.ItemExistInPLItemM(trans.Account, trans.ItemNo)) Then
                Me.AddMessage("ItemExistsOnPostedList", New String() {trans.Account, trans.ItemNo})
                Return False
            End If

            Return True
        End Function
    End Class
End Namespace
