Namespace Financial

Public Enum ModuleLedgerEnum
    ''' <summary>
    ''' NotSet is 0, so a ModuleLedger never assigned reads NotSet.
    ''' </summary>
    NotSet
    SalesLedger
    PurchaseLedger
End Enum
End Namespace
