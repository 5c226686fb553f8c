' WCF contract for invoices with one account-defaults operation that takes and returns lists of
' InvoiceBaseDTO.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes

<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IInvoiceBaseAPI
    Inherits IFinanceAPI


    <OperationContract>
    <CompanyPermissionRequired>
    Function GetAccountDefaults(items As List(Of InvoiceBaseDTO)) As List(Of InvoiceBaseDTO)


End Interface
