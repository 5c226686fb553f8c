' Turns a sales order document number into an invoice DTO.
Imports Prilelia.Sage200.Finance.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder

Public Interface ISopReport
    Function GetSopInvoice(documentNumber As String) As SOPInvoiceDTO
End Interface
