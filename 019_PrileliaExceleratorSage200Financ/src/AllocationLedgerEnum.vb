' Lists the two ledgers an allocation can belong to: SL and PL.
Namespace Prilelia.Excelerator.Sage200.Finance
Public Enum AllocationLedgerEnum
    SL
    PL
End Enum
End Namespace
