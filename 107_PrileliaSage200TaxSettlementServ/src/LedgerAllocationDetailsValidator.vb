Imports Prilelia.Sage200.Finance.Server.LedgerInvoice
Imports Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation

''' <summary>
''' Sets each detail's amount to allocate on the outstanding invoice it names, on the trader's
''' allocation that TaxSettlementAllocationValidator made.
''' </summary>
Public Class LedgerAllocationDetailsValidator
    Inherits AllocationDetailValidator

    Public Sub New(ledgerInvoiceSDAO As LedgerInvoiceSDAO)
        MyBase.New(ledgerInvoiceSDAO)
    End Sub
End Class
