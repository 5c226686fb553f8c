' Rejects allocations that have no external source id, and allocations whose source id already
' appears in the payment allocation history; in the second case the message reports the order that
' payment was received for. It derives from DTOValidatorBase directly and does not check IsValid
' first, so its checks run whatever earlier validators decided.
Imports Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server
Imports Sage.Accounting.SOP
Imports Prilelia.Sage200.Finance.Server.OrderPayAllocHistory
Imports Prilelia.DTO.Base

Namespace Validators
  Public Class ExternalIDValidator
    Inherits DTOValidatorBase(Of OrderPaymentAllocationDTO)

    Protected _salesOrderByExternalId As IItemByExternalId(Of SOPOrder)
    Protected _sopOrderPayAllocHistoryAPI As SopOrderPayAllocHistoryAPI

    Public Sub New(salesOrderByExternalId As IItemByExternalId(Of SOPOrder), sopOrderPayAllocHistoryAPI As SopOrderPayAllocHistoryAPI)

      If salesOrderByExternalId Is Nothing Then
        Throw New ArgumentNullException("salesOrderByExternalId")
      End If

      If sopOrderPayAllocHistoryAPI Is Nothing Then
        Throw New ArgumentNullException("sopOrderPayAllocHistoryAPI")
      End If

      _salesOrderByExternalId = salesOrderByExternalId
      _sopOrderPayAllocHistoryAPI = sopOrderPayAllocHistoryAPI

    End Sub

    Protected Overrides Function InternalValidate(objectToValidate As OrderPaymentAllocationDTO) As Boolean

      ' A missing or blank SourceID sets NoMethod but leaves IsValid as it was.
      If objectToValidate.SourceID Is Nothing OrElse String.IsNullOrWhiteSpace(objectToValidate.SourceID.ToString) Then
        MessageParameters = New List(Of String)({"External id required."})
        AddMessage("Generic")
        objectToValidate.AllocationMethod = EnumAllocationMethodToUse.NoMethod
        Return False
      End If

      If _sopOrderPayAllocHistoryAPI.IsExternalIdExists(objectToValidate.SourceID.ToString) Then
        ' For a duplicate with no document number, the number is taken from the order found by
        ' external id so the message can name it. If no order is found, an exception is thrown
        ' instead of adding a message.
        If String.IsNullOrWhiteSpace(objectToValidate.DocumentNo) Then
          Dim invoiceResult = _salesOrderByExternalId.GetExistingItem(objectToValidate)
          If invoiceResult Is Nothing OrElse invoiceResult.SageObject Is Nothing Then
            Throw New Exception(String.Format("Invalid id {0}", objectToValidate.SourceID.ToString))
          End If

          objectToValidate.DocumentNo = invoiceResult.SageObject.DocumentNo
          ' The Sage order is disposed once its number has been copied.
          invoiceResult.SageObject.Dispose()

        End If
        AddMessage("Generic", String.Format("This payment {0} already received for order {1}", objectToValidate.SourceID.ToString, objectToValidate.DocumentNo))
        objectToValidate.IsValid = False
        Return False
      End If


      Return True
    End Function

  End Class

End Namespace
