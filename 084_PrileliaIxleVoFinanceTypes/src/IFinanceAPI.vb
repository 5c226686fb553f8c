' WCF contract for financial batches: fetch one batch by its identifier for download, fetch it
' through the WithAllocate variant, or list the batches of a given type. Each operation is marked
' CompanyPermissionRequired.
Imports System.ServiceModel
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.Financial

<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IFinanceAPI
    Inherits IBusinessAPI

    <OperationContract()>
    <CompanyPermissionRequired()>
    Function GetDataforDownload(batch As String) As FinancialBatchDTO

    <OperationContract()>
    <CompanyPermissionRequired()>
    Function GetDataforDownloadWithAllocate(batch As String) As FinancialBatchDTO

    <OperationContract()>
    <CompanyPermissionRequired()>
    Function GetBatches(BatchType As String) As List(Of FinancialBatchDTO)
End Interface
