Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.Types.Invoicing
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header

''' <summary>
''' Inherits IOrderAPI, so every order member, with its CompanyPermissionRequired mark, is also
''' part of the invoicing contract.
''' </summary>
Public Interface IInvoicingAPI
    Inherits IOrderAPI

    ''' <summary>Prints a document according to chosen criteria</summary>
    ''' <remarks></remarks>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function PrintDocument(documents As PrintDocumentsDTO) As Boolean

    ''' <summary>Get Ivoices print layuts.</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetInvoicePrintLayouts() As List(Of String)

    ''' <summary>Get Credit Notes print layouts.</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetCreditNotePrintLayouts() As List(Of String)

    ''' <summary>Gets the image status of the Document Header.</summary>
    ''' <remarks></remarks>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetDocumentPrintStatus(document As InvoiceDTO) As String

    ''' <summary>
    ''' Returns whole order DTOs chosen by browse arguments.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetInvoices(dataArgs As BrowseGetDataArgs) As List(Of OrderDTO)

    ''' <summary>
    ''' Returns untyped rows, so every runtime type placed in the list must be known to the data
    ''' contract serializer or the reply cannot be serialized.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetInvoicesByFields(ByVal dataArgs As BrowseGetDataArgs) As List(Of Object)

End Interface
