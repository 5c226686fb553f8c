' Declares sales-invoice operations, all gated by company permission. They list print layouts for
' invoices and credit notes, print a batch of documents, report one invoice's print status, and
' browse invoices.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.Types.Invoicing

Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header

Public Interface ISOPInvoicesAPI

    ''' <summary>
    ''' Returns a single Boolean for the whole batch.
    ''' </summary>
    <CompanyPermissionRequired()> <OperationContract()> Function PrintDocument(
        documents As PrintDocumentsDTO) As Boolean

    <CompanyPermissionRequired()> <OperationContract()> Function GetInvoicePrintLayouts() As List(Of String)

    <CompanyPermissionRequired()> <OperationContract()> Function GetCreditNotePrintLayouts() As List(Of String)


    <CompanyPermissionRequired()> <OperationContract()> Function GetDocumentPrintStatus(
        document As InvoiceDTO) As String

    ''' <summary>
    ''' GetInvoices and GetInvoicesByFields take the same browse arguments. This one returns typed
    ''' InvoiceDTO objects, while GetInvoicesByFields returns untyped objects.
    ''' </summary>
    <CompanyPermissionRequired()> <OperationContract()> Function GetInvoices(
                                  ByVal dataArgs As BrowseGetDataArgs) As List(Of InvoiceDTO)

    <CompanyPermissionRequired()> <OperationContract()> Function GetInvoicesByFields(
                                  dataArgs As BrowseGetDataArgs) As List(Of Object)

End Interface
