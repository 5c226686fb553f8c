' Item validator that first runs the base batch check, then rejects the line when the ledger
' lookup reports its account and item number already present.
Imports Prilelia.IxleVo.SLInvoice2.DAO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item

Namespace Validation.Item
    Public Class SLItemExistsInOtherBatch
        Inherits ItemExistsInOtherBatchNew

        ''' <summary>
        ''' Must be assigned before validation runs, because InternalValidate calls it directly.
        ''' </summary>
        Public Property SLInvoiceDAO As ISLInvoiceDAO

        Protected Overrides Function InternalValidate(ByVal finItem As BusinessDTO) As Boolean

            Dim Isvalid As Boolean = True

            ' Implicit conversion; an object not implementing the item interface raises a cast
            ' error here.
            Dim slLineItem As IFinancialTransItem = finItem

            If MyBase.InternalValidate(finItem) Then
                ' Check for any record in SL Items with the same item. If found, then error.
                If SLInvoiceDAO.ExistsOnSLItemM(slLineItem.Account, slLineItem.ItemNo) < 1 Then
                    Isvalid = True
                Else
                    AddMessage("SLItemExistsInOtherBatch.ItemExistsForCustomer")
                    Isvalid = False
                End If
            Else
                ' A base failure skips the ledger lookup and adds no message of its own.
                Isvalid = False
            End If

            Return Isvalid

        End Function

    End Class
End Namespace
