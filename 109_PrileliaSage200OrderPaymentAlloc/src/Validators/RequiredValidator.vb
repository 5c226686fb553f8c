' Loads the sales order named by DocumentNo into SalesOrderDto, records a derived order status,
' and decides how the payment is allocated. A fully invoiced order gets Invoice, one that can
' still be amended gets OrderPayment, and any other order gets NoMethod with a failure message.
' AllocateToOrderValidator later reads the SalesOrderDto and AllocationMethod set here. A missing
' DocumentNo or SourceID throws rather than adding a message.
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting.SOP
Imports Sage.Accounting.OrderProcessing

Namespace Validators
  Public Class RequiredValidator
    Inherits OrderPaymentBaseValidator

    Private _salesOrderSDAO As ISalesOrderSDAO

    Public Sub New(salesOrderSDAO As ISalesOrderSDAO)

      If salesOrderSDAO Is Nothing Then
        Throw New ArgumentNullException("salesOrderSDAO")
      End If

      _salesOrderSDAO = salesOrderSDAO
    End Sub

    Protected Overrides Function InternalValidate(objectToValidate As OrderPaymentAllocationDTO) As Boolean
      If Not objectToValidate.IsValid Then
        Return False
      End If

      If String.IsNullOrWhiteSpace(objectToValidate.DocumentNo) OrElse objectToValidate.SourceID Is Nothing OrElse String.IsNullOrWhiteSpace(objectToValidate.SourceID.ToString) Then
        Throw New Exception("Document No and source id required.")
      End If

      objectToValidate.SalesOrderDto = _salesOrderSDAO.GetSalesOrder(objectToValidate.DocumentNo, True, False)
      If objectToValidate.SalesOrderDto Is Nothing Then
        AddMessage("InvalidDocumentNumber", objectToValidate.DocumentNo)
        objectToValidate.AllocationMethod = EnumAllocationMethodToUse.NoMethod
        Return False
      End If

      ' Status is set before the allocation branches, so every loaded order gets an OrderStatus
      ' even when it is then rejected.
      Dim sopOrderPayment = CType(objectToValidate.SalesOrderDto.SageObject, SOPOrderReturn)
      SetOrderStatus(sopOrderPayment, objectToValidate)

      ' A fully invoiced order goes to invoice allocation without the order being stored in
      ' SageObject.
      If sopOrderPayment.DocumentStatus = DocumentStatusEnum.FullyInvoiced Then
        objectToValidate.AllocationMethod = EnumAllocationMethodToUse.Invoice
        Return True
      End If

      ' Needs both Sage's IsAmendable and none of the invoicing or customer-payment states checked
      ' in CanAmendTheOrderPayment.
      If sopOrderPayment.IsAmendable AndAlso CanAmendTheOrderPayment(sopOrderPayment) Then
        objectToValidate.SageObject = sopOrderPayment
        objectToValidate.AllocationMethod = EnumAllocationMethodToUse.OrderPayment
        Return True
      End If

      AddMessage("Generic", "Cannot allocate payment either to order or to invoice because order is not completed or not in a amendable state.")
      objectToValidate.AllocationMethod = EnumAllocationMethodToUse.NoMethod
      Return False

    End Function

    ''' <summary>
    ''' Returns False if any invoicing flag is set or the status is FullyInvoiced or
    ''' CustomerPayment, and True otherwise.
    ''' </summary>
    Private Function CanAmendTheOrderPayment(order As SOPOrderReturn) As Boolean
      If order.IsPartiallyInvoiced OrElse
          order.IsFullyInvoiced OrElse
          order.PaymentInvoiced OrElse
          order.DocumentStatus = DocumentStatusEnum.FullyInvoiced OrElse
          order.DocumentStatus = DocumentStatusEnum.CustomerPayment Then
        Return False
      End If

      Return True
    End Function

    'Set order status
    Private Sub SetOrderStatus(sopOrder As SOPOrderReturn, orderPaymentDto As OrderPaymentAllocationDTO)

      ' Both flags are read once, then checked after the despatch state; the first matching branch
      ' sets the status.
      Dim orderReadyForInvoicePrint As Boolean = sopOrder.ReadyForInvoicePrint
      Dim orderIsComplete As Boolean = sopOrder.IsComplete

      If Not sopOrder.IsFullyDespatched Then
        orderPaymentDto.OrderStatus = OrderStatus.PartlyDispatchedInComplete
        Return
      End If

      If orderReadyForInvoicePrint Then
        orderPaymentDto.OrderStatus = OrderStatus.ReadyForInvoicing
        Return
      End If

      ' A fully despatched order that is neither ready for invoice print nor complete counts as
      ' dispatched but incomplete.
      If orderReadyForInvoicePrint = False AndAlso orderIsComplete = False Then
        orderPaymentDto.OrderStatus = OrderStatus.DispatchedInComplete
        Return
      End If

      If Not orderIsComplete Then
        orderPaymentDto.OrderStatus = OrderStatus.AwaitingProcessing
        Return
      End If

      ' Reached for a fully despatched order that is complete and not ready for invoice print.
      If orderIsComplete Then
        orderPaymentDto.OrderStatus = OrderStatus.PartiallyInvoiced
      End If

    End Sub

  End Class

End Namespace
