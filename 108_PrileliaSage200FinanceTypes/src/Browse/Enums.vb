' Defines the numeric codes that the browse and order services share. They cover receipt versus
' payment, ledger item types, and sales and purchase document types. The System.ComponentModel
' import supplies the Description attribute, which gives each order document type its display
' text.
Imports System.ComponentModel

Namespace Browse

    ''' <summary>
    ''' Numbering starts at 1, so the default value of this enum (0) matches no named member.
    ''' </summary>
    Public Enum ReceiptOrPaymentEnum
        Receipt = 1
        Payment = 2
    End Enum

    ''' <summary>
    ''' Each value after DeletedRecord is a distinct power of two, so several types fit in one
    ''' integer by Or-ing them; for example, Invoice Or CreditNote gives 12. The enum has no Flags
    ''' attribute, so ToString prints such a sum as a plain number.
    ''' </summary>
    Public Enum TradingItemTypeEnum
        ItemTypeTypeDeletedRecord = 0
        ItemTypeTypePurchasePaymentSalesReceipt = 1
        ItemTypeTypePurchaseReceiptSalesPayment = 2
        ItemTypeTypeInvoice = 4
        ItemTypeTypeCreditNote = 8
        ItemTypeTypeOpeningBalanceInvoice = 16
        ItemTypeTypeOpeningBalanceCreditNote = 32
        ' The other posted entry types that 058's account item browse filters on.
        FinanceCharges = 64
        JournalIns = 128
        JournalOuts = 256

    End Enum

    Public Enum SalesOrderTypeEnum
        ''' <summary>
        ''' Members without an explicit value count up by one from 0, so Return is 1, Quote 3,
        ''' Invoice 8 and CreditNote 9.
        ''' </summary>
        <Description("Sales Order")>
        EnumSopDocumentTypeSalesOrder = 0
        <Description("Sales Return")>
        EnumSOPDocumentTypeReturn
        <Description("Pro Forma Invoice")>
        EnumSOPDocumentTypeProforma
        <Description("Quotation")>
        EnumSOPDocumentTypeQuote
        <Description("Repeat Template")>
        EnumSOPDocumentTypeRepeat
        <Description("Tax Only Invoice")>
        EnumSOPDocumentTypeTaxOnlyInvoice
        <Description("Tax Only Credit Note")>
        EnumSOPDocumentTypeTaxOnlyCredit
        <Description("T e-Mail Order")>
        EnumSOPDocumentTypeTemailSalesOrder
        <Description("Invoice")>
        EnumSOPDocumentTypeInvoice
        <Description("Credit Note")>
        EnumSOPDocumentTypeCreditNote

        ' The same types under the names that the browses and the server use.
        SalesOrder = EnumSopDocumentTypeSalesOrder
        ''' <summary>
        ''' The aliases add no new values and carry no Description. When one value has several
        ''' names, Enum.ToString and Enum.GetName may return any one of them.
        ''' </summary>
        SalesOrders = EnumSopDocumentTypeSalesOrder
        Quotation = EnumSOPDocumentTypeQuote
        ''' <summary>
        ''' The brackets are needed because Return is a Visual Basic keyword.
        ''' </summary>
        [Return] = EnumSOPDocumentTypeReturn
        Returns = EnumSOPDocumentTypeReturn
    End Enum

    Public Enum PurchaseOrderTypeEnum
        <Description("Order")>
        EnumPOPDocumentTypeOrder = 0
        <Description("Return")>
        EnumPOPDocumentTypeReturn

        ' The same types under the names that the browses use.
        PurchaseOrder = EnumPOPDocumentTypeOrder
        ''' <summary>
        ''' This gives PurchaseOrder the value 0 and PurchaseReturn the value 1.
        ''' </summary>
        PurchaseReturn = EnumPOPDocumentTypeReturn
    End Enum


End Namespace
