Imports System.ServiceModel

Namespace SalesLedger.Allocation

    ''' <summary>
    ''' Sales ledger allocation: the allocation calls for customer accounts.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
    Public Interface ISalesLedgerAllocationAPI
        Inherits ILedgerAllocationAPI
    End Interface

End Namespace
