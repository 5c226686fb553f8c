Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Types.Interfaces
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports WCFExtrasPlus.Wsdl.Documentation

Namespace SOPInvoice

    ''' <summary>
    ''' WCF service contract, extending IS200BusinessAPI, with one operation that returns a single
    ''' sales invoice as a SOPInvoiceDTO for a document number string; the operation is tagged
    ''' CompanyPermissionRequired, and SOPInvoiceDTO is registered as a known type for
    ''' serialization.
    ''' </summary>
    <XmlComments>
    <ServiceContract(Namespace:="http://www.erpvendor.example/IxleVo")>
    <ServiceKnownType(GetType(SOPInvoiceDTO))>
    Public Interface ISOPInvoiceAPI
        Inherits IS200BusinessAPI


        ''' <summary>
        ''' Fetches one invoice by its document number string.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetSOPInvoice(documentNumber As String) As SOPInvoiceDTO

    End Interface

End Namespace
