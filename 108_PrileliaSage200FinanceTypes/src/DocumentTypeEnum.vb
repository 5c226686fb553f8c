' Numbers each kind of document or record the finance types handle, as a data contract enum so
' values can cross service calls. Members run from 0 to 27, and some values are shared by more
' than one name.
Imports System.Runtime.Serialization

''' <summary>
''' Defines document types
''' </summary>
''' <remarks>
''' These correspond to the types seen in the Audit log table.
''' </remarks>
<DataContract()>
Public Enum DocumentTypeEnum
    <EnumMember()> SalesOrder = 0
    <EnumMember()> SalesInvoice = 1
    <EnumMember()> PurchaseOrder = 2
    <EnumMember()> PurchaseInvoice = 3
    <EnumMember()> CustomerStatement = 4
    <EnumMember()> SalesCreditNotes = 5
    <EnumMember()> CustomerDebtorsLetters = 6
    <EnumMember()> SalesDespatchNotes = 7
    <EnumMember()> SalesQuotations = 8
    <EnumMember()> PurchaseCreditNotes = 9
    <EnumMember()> PurchaseRemittance = 10
    <EnumMember()> PurchaseReturn = 11
    <EnumMember()> SalesProforma = 12
    <EnumMember()> DraftBill = 13
    <EnumMember()> BillingInvoice = 14
    <EnumMember()> BillingCreditNote = 15
    <EnumMember()> SOPOrderAcknowledgement = 16
    <EnumMember()> SalesReturns = 17
    <EnumMember()> [Stock] = 18
    <EnumMember()> Customer = 19
    <EnumMember()> Supplier = 20
    <EnumMember()> CashBook = 21
    <EnumMember()> NominalJournal = 22
    ''' <summary>
    ''' PurchaseLedger has the same value, 22, as NominalJournal, and PLPayment has SalesLedger's
    ''' 23. A stored or received 22 or 23 therefore cannot tell which of its two names was meant.
    ''' </summary>
    <EnumMember()> PurchaseLedger = 22
    <EnumMember()> SalesLedger = 23
    <EnumMember()> PLPayment = 23
    <EnumMember()> SLReceipt = 24
    <EnumMember()> PriceBand = 25
    <EnumMember()> TaxSettlement = 26
    <EnumMember()> CustomerDeliverAddress = 27

    ' The same document types under the names that the layout browses use.
    CustomerDeliveryAddress = CustomerDeliverAddress
    ''' <summary>
    ''' These aliases carry no EnumMember attribute and each takes the value of an existing member,
    ''' so SLInvoice, dtSLInvoice and SalesInvoice are all 1.
    ''' </summary>
    SLInvoice = SalesInvoice
    dtSLInvoice = SalesInvoice
    dtSLCreditNote = SalesCreditNotes
    SalesCreditNote = SalesCreditNotes
    SOrder = SalesOrder
    eSalesLedger = SalesLedger
    SupplierReport = Supplier
    OE4 = NominalJournal
End Enum
