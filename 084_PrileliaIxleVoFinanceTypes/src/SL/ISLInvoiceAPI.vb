Imports System.ServiceModel

Namespace SL
''' <summary>
''' Sales ledger invoices and credit notes: saved, validated and downloaded as invoice batches.
''' </summary>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface ISLInvoiceAPI
    Inherits IInvoiceBaseAPI
End Interface

''' <summary>
''' The finance look-ups offered to the sales ledger invoice sheet.
''' </summary>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface ISLInvoiceBrowseAPI
    Inherits IFinanceBrowseAPI
End Interface
End Namespace
