''' <summary>
''' There are no explicit values, so members are numbered from 0 in declaration order. Inserting
''' or reordering a member renumbers every later one, which changes any value held as a number.
''' </summary>
Public Enum ModuleTypeEnum
    CBPayments
    CBReceipts
    CustomerDeliveryAddress
    Customers
    Invoicing
    NLJournal
    NominalReconciliation
    OrderPaymentAllocation
    PLInvoice
    PriceBands
    PurchaseLedgerAllocation
    PurchaseOrders
    PurchaseReturns
    SalesLedgerAllocation
    SalesOrder
    SalesQuotation
    SalesReturns
    SLInvoice
    SOPInvoice
    Stocks
    StockTransfers
    SupplierPriceList
    Suppliers
    TaxSettlementCreditNote
    ' The Sage 200 module groups whose ledger a transaction date is checked against (058
    ' TransactionDatesValidator).
    Sales
    Purchasing
    Cashbook
    Opportunities
    Projects
    Core
    Nominal
End Enum
