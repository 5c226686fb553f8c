' Adds one extra duplicate test to the base ItemRepeatedWithinDTONew comparison of two items. It
' applies only when the DA0904 project flag is on, PLPAYREF is "YES" and the compared invoice has
' a payment reference. In that case, two items with different OurIDs but the same account and
' payment reference are flagged. Otherwise the pair passes.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.Financial


Namespace Validation.Batch
Public Class PLItemRepeatedWithInBatch
    Inherits Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Batch.ItemRepeatedWithinDTONew
    Protected Overrides Function AdditionalItemCheck(checkItem As IFinancialTransItem, financialTransItem As Prilelia.IxleVo.Finance.Types.Financial.IFinancialTransItem) As Boolean

        Dim returnValue As Boolean = True
        Dim transItem As Finance.Types.InvoiceBaseDTO = DirectCast(checkItem, Finance.Types.InvoiceBaseDTO)
        Dim invoiceDTO As Finance.Types.InvoiceBaseDTO = CType(financialTransItem, Finance.Types.InvoiceBaseDTO)

        If MyBase.ProjectConfig.DA0904 AndAlso SageConfig.GetString("PLPAYREF") = "YES" AndAlso Not String.IsNullOrWhiteSpace(invoiceDTO.InvoiceExtra.PaymentReference) Then
            ' Message parameters are set before the test: account and item number (blank becomes
            ' ""), then the OurIDs of the compared item and the checked item.
            MessageParameters =
                        New List(Of String) From
                        {
                            If(String.IsNullOrWhiteSpace(transItem.Account), "", transItem.Account),
                            If(String.IsNullOrWhiteSpace(transItem.ItemNo), "", transItem.ItemNo),
                            invoiceDTO.OurID.ToString(),
                            transItem.OurID.ToString()}

            ' The non-short-circuit And evaluates all three comparisons. For example, OurIDs 3 and
            ' 5 with equal accounts and equal payment references fail. Equal OurIDs pass, because
            ' an item is never flagged against itself.
            If Not transItem.OurID = invoiceDTO.OurID _
                        And checkItem.Account = invoiceDTO.Account _
                        And transItem.InvoiceExtra.PaymentReference = invoiceDTO.InvoiceExtra.PaymentReference Then
                AddMessage("ItemNumberRepeatedInBatch")
                returnValue = False
            End If
        End If

        invoiceDTO = Nothing
        Return returnValue

    End Function
End Class
End Namespace
