Imports System.Runtime.Serialization

''' <summary>
''' Defines document types
''' </summary>
''' <remarks>
''' These correspond to the types seen in the Audit log table.
''' </remarks>
<DataContract()>
Public Enum DocumentTypeEnum
    ''' <summary>
    ''' Each member's number is what matches the type code in the audit log table, so add new
    ''' types at the end with an unused number instead of renumbering existing ones.
    ''' </summary>
    <DataMember()> SalesOrder = 0
    <DataMember()> SalesInvoice = 1
    <DataMember()> PurchaseOrder = 2
    <DataMember()> PurchaseInvoice = 3
    <DataMember()> CustomerStatement = 4
    <DataMember()> SalesCreditNotes = 5
    <DataMember()> CustomerDebtorsLetters = 6
    <DataMember()> SalesDespatchNotes = 7
    <DataMember()> SalesQuotations = 8
    <DataMember()> PurchaseCreditNotes = 9
    <DataMember()> PurchaseRemittance = 10
    <DataMember()> PurchaseReturn = 11
    <DataMember()> SalesProforma = 12
    <DataMember()> DraftBill = 13
    <DataMember()> BillingInvoice = 14
    <DataMember()> BillingCreditNote = 15
    <DataMember()> SOPOrderAcknowledgement = 16
    <DataMember()> SalesReturns = 17
    <DataMember()> [Stock] = 18
    <DataMember()> Customer = 19
    <DataMember()> Supplier = 20
    <DataMember()> CashBook = 21
    <DataMember()> NominalJournal = 22
    <DataMember()> PurchaseLedger = 22
    <DataMember()> SalesLedger = 23
    <DataMember()> PLPayment = 23
    <DataMember()> SLReceipt = 24
    <DataMember()> PriceBand = 25
    <DataMember()> TaxSettlement = 26
    ''' <summary>
    ''' This is the highest value in the list. A new document type takes the next number after
    ''' it.
    ''' </summary>
    <DataMember()> CustomerDeliverAddress = 27

    ' The same document types under the names that the layout browses use.
    CustomerDeliveryAddress = CustomerDeliverAddress
    SLInvoice = SalesInvoice
    dtSLInvoice = SalesInvoice
    dtSLCreditNote = SalesCreditNotes
    SalesCreditNote = SalesCreditNotes
    SOrder = SalesOrder
    eSalesLedger = SalesLedger
    SupplierReport = Supplier
    OE4 = NominalJournal
End Enum
