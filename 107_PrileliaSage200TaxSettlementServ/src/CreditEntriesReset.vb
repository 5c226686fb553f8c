' Clears the credit-side allocation amounts on the sales allocation adjustment stored on a trader
' allocation DTO. If no adjustment has been attached yet, it does nothing, and it returns True in
' every case.
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
Imports Sage.Accounting.SalesLedger

Public Class CreditEntriesReset
    Inherits AllocationResetEntriesValidator

    Protected Overrides Function InternalValidate(objectToValidate As TraderAllocationBaseDTO) As Boolean
        If objectToValidate.SageAllocationObject Is Nothing Then
            Return True
        End If

        ' The cast expects the stored object to be a sales allocation adjustment; any other type
        ' throws InvalidCastException.
        Dim creditNoteAllocation = CType(objectToValidate.SageAllocationObject, SalesAllocationAdjustment)
        creditNoteAllocation.ResetCreditAllocationHandler(creditNoteAllocation.SalesCreditEntries)
        Return True
    End Function
End Class
