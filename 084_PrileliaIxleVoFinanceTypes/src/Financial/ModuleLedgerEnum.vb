Namespace Financial

Public Enum ModuleLedgerEnum
    ''' <summary>
    ''' NotSet is 0, so a ModuleLedger never assigned reads NotSet.
    ''' </summary>
    NotSet
    SalesLedger
    PurchaseLedger
    ' The same ledgers under the names the batch code uses; cash book payments post as purchase
    ' ledger batches and receipts as sales ledger batches.
    SL = SalesLedger
    Sales = SalesLedger
    Customer = SalesLedger
    Cash = SalesLedger
    PL = PurchaseLedger
    Purch = PurchaseLedger
    Purchase = PurchaseLedger
    Purchase_Ledger = PurchaseLedger
    Supplier = PurchaseLedger
    Credit = PurchaseLedger
    CP = PurchaseLedger
    CB = PurchaseLedger
    CBL = PurchaseLedger
End Enum
End Namespace
