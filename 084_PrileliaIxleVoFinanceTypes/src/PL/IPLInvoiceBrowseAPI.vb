' Browse service contract for purchase ledger invoices. It returns batch numbers, our reference
' numbers and supplier invoices as plain strings, and it returns the authorisers as user records.
' Known-type attributes register the invoice base and batch types so they can be serialized.
Imports System.ServiceModel
Imports Prilelia.IxleVo.Finance.Types.PO
Imports Prilelia.DTO.Base.Attributes

Namespace PL
    <ServiceContract(Namespace:="http://www.vendor.example/IxleVo")>
    <ServiceKnownType(GetType(PLInvoiceBaseDTO))>
    <ServiceKnownType(GetType(PLInvoiceBatchDTO))>
    Public Interface IPLInvoiceBrowseAPI
        Inherits IFinanceBrowseAPI

        <OperationContract> <CompanyPermissionRequired()>
        Function GetBatchNumbers() As List(Of String)


        <OperationContract> <CompanyPermissionRequired()>
        <CacheResultByCompany()>
        Function GetAuthorisers() As List(Of POUserBaseDTO)

        <OperationContract> <CompanyPermissionRequired()>
        Function GetOurReferenceNumbers() As List(Of String)

        <OperationContract> <CompanyPermissionRequired()>
        Function GetSupplierInvoices() As List(Of String)

    End Interface
End Namespace
