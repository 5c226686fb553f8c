Imports System.ServiceModel

Namespace PurchaseLedger.Allocation

    ''' <summary>
    ''' Purchase ledger allocation: the allocation calls for supplier accounts.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
    Public Interface IPurchaseLedgerAllocationAPI
        Inherits ILedgerAllocationAPI
    End Interface

End Namespace
