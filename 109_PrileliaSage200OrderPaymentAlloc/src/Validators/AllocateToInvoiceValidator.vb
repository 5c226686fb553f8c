' Validates an order payment marked AllocateToInvoice and builds the sales ledger allocation that
' the server API later validates and saves. It looks up the invoice view by order document number
' and picks a bank code. It then nests a customer allocation with one detail line under a bank
' allocation and stores the view as the allocation's Sage object.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.SalesLedgerAllocation.Server
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting.SOP.Views

Namespace Validators
    Public Class AllocateToInvoiceValidator
        Inherits OrderPaymentBaseValidator

        Public Property SalesLedgerAllocationApi As SalesLedgerAllocationServerAPI

        Protected Overrides Function InternalValidate(objectToValidate As OrderPaymentAllocationDTO) As Boolean
            ' Items using any other allocation method pass untouched.
            If objectToValidate.AllocationMethod <> EnumAllocationMethodToUse.AllocateToInvoice Then
                Return True
            End If

            ' IsValid is reset to True before the group runs, so False here means an earlier check
            ' on this item rejected it.
            If Not objectToValidate.IsValid() Then
                Return False
            End If

            'Check invoice exists
            Dim docViews As New SOPOrderItemInvoiceItemViews
            docViews.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentNo", objectToValidate.DocumentNo))
            ' Takes the first view matching the document number, or Nothing when none exists.
            Dim sopOrderItemInvoiceItemView = docViews.First

            If sopOrderItemInvoiceItemView Is Nothing Then
                AddMessage("InvoiceNotPosted", objectToValidate.DocumentNo)
                Return False
            End If

            'Build allocation object
            Dim allocHead = If(objectToValidate.AllocationBaseDTO, New SalesAllocationBaseDTO)

            'Add bank details
            Dim bankAlloc As New SalesBankAllocationDTO 'Same as Bank Code
            ' A blank bank code falls back to the payment method's default bank code, and the item
            ' is updated with that value.
            If String.IsNullOrWhiteSpace(objectToValidate.BankCode) Then
                objectToValidate.BankCode = objectToValidate.PaymentMethodDefaultBankCode
            End If
            If String.IsNullOrWhiteSpace(objectToValidate.BankCode) Then
                AddMessage("Generic", "Payment method or bank code required")
                ' The view is disposed only on this failure path. On success it is kept on the DTO
                ' and disposed later by the server API.
                TryCast(sopOrderItemInvoiceItemView, IDisposable)?.Dispose()
                Return False
            End If
            bankAlloc.BankCode = objectToValidate.BankCode

            'Add customer details
            Dim custAlloc As New SalesAllocationDTO 'Same as Ledger Code
            custAlloc.Account = sopOrderItemInvoiceItemView.AccountReference 'Customer Code
            ' Example: with a blank PaymentReference, Reference is the invoice number and
            ' SecondReference is the order number. With PaymentReference "PAY1", Reference is
            ' "PAY1" and SecondReference is the invoice number.
            custAlloc.Reference = If(String.IsNullOrWhiteSpace(objectToValidate.PaymentReference), sopOrderItemInvoiceItemView.SOPInvoiceDocumentNo, objectToValidate.PaymentReference)
            custAlloc.SecondReference = If(String.IsNullOrWhiteSpace(objectToValidate.PaymentReference), sopOrderItemInvoiceItemView.DocumentNo, sopOrderItemInvoiceItemView.SOPInvoiceDocumentNo)
            custAlloc.CashAmount = objectToValidate.PaymentReceived
            ' A single detail line allocates the whole received amount to the invoice.
            custAlloc.SalesAllocationDetails.Add(New SalesAllocationDetailDTO With {
                                                    .Reference = sopOrderItemInvoiceItemView.SOPInvoiceDocumentNo,  'Proforma Invoice Number
                                                    .SecondReference = sopOrderItemInvoiceItemView.DocumentNo, 'Order No
                                                    .AllocateAmount = objectToValidate.PaymentReceived})

            bankAlloc.TraderAllocationList.Add(custAlloc)
            allocHead.TraderAllocationList.Add(bankAlloc)
            objectToValidate.AllocationBaseDTO = allocHead
            objectToValidate.AllocationBaseDTO.SageObject = sopOrderItemInvoiceItemView

            Return True
        End Function

        Private Function IsPaymentAllocatedToInvoice(documentNumber As String, externalId As String) As Boolean
            Return False
        End Function
    End Class
End Namespace
