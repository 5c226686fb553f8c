' Rejects a purchase invoice whose non-blank our-reference is already in use, checking in turn the
' other items in the same batch, items on unposted batches, and items already posted. Each check
' stops at the first clash with its own message. A blank reference skips all three checks. The two
' DAO properties supply the unposted and posted lookups.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.API.Framework

Namespace Validation.Item
Public Class OurReferenceValidator
    Inherits Common.SEDTOValidatorNew(Of Finance.Types.PL.PLInvoiceDTO)

    Property PLInvoiceBatchDAO As IPLInvoiceBatchDAO
    Property PLItemDAO As IPLItemDAO

    Protected Overrides Function InternalValidate(objectToValidate As Finance.Types.PL.PLInvoiceDTO) As Boolean
        Dim validationOK As Boolean = True
        ' Parameters are set first so that every message below can use the reference, item number
        ' and batch number.
        MessageParameters = {objectToValidate.OurReference, objectToValidate.ItemNo, objectToValidate.Batch.BatchNo}.ToList
        Try
            ' Check for blank fields.
            If String.IsNullOrWhiteSpace(objectToValidate.OurReference) Then
                Return True
            End If
            'Our Reference repeated on same batch
            Dim i As Integer = 1
            For Each itemInBatch As Finance.Types.PL.PLInvoiceDTO In objectToValidate.PLInvoiceBatchDTO.PLInvoiceList
                ' The validated item's OurID is overwritten with the 1-based position on each
                ' pass, so if the list holds this same object, its own entry compares equal and is
                ' skipped. OurID ends at the last position visited.
                objectToValidate.OurID = i
                If objectToValidate.OurID <> itemInBatch.OurID AndAlso objectToValidate.OurReference = itemInBatch.OurReference Then
                    AddMessage("OurReferenceValidator.OurReferenceRepeatedinBatch", APIUtils.Literal(itemInBatch.ItemNo))
                    Return False
                End If
                i += 1
            Next

            'Cannot enter the same Our Reference twice on a different unposted batch, unless the same Account No
            If validationOK AndAlso Not (String.IsNullOrWhiteSpace(objectToValidate.OurReference)) Then
                Dim existingReference = Me.PLInvoiceBatchDAO.OurReferenceExistOnUnpostedBatch(objectToValidate.OurReference)
                If Not existingReference Is Nothing Then
                    ' The found item is accepted only when both the account and the item number
                    ' match. For example, the same account with item 0002 against 0001 still
                    ' fails.
                    If objectToValidate.Account <> existingReference.Account OrElse objectToValidate.ItemNo <> existingReference.ItemNo Then
                        AddMessage("OurReferenceValidator.OurReferenceAlreadyExistInBatch", APIUtils.Literal(existingReference.Batch.BatchNo))
                        Return False
                    End If
                End If
            End If

            'Cannot enter the same Our Reference twice on a posted batch
            If validationOK AndAlso Not (String.IsNullOrWhiteSpace(objectToValidate.OurReference)) AndAlso PLItemDAO.OurReferenceExist(objectToValidate.OurReference) Then
                AddMessage("OurReferenceValidator.OurReferenceExistsPosted")
                Return False
            End If
            Return validationOK
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
End Namespace
