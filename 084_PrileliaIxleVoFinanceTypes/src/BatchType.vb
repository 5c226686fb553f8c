''' <summary>
''' Members take implicit values 0 to 5; inserting one renumbers those after it.
''' </summary>
Public Enum BatchType     ''' is used to control access to the Invoice Entry screen
    InvoiceEntry
    RecurringTransactions
    RecurringTransactionsMulti
    InvoiceProcessing
    ProcessCreditNotes
    AllocateCash

End Enum
