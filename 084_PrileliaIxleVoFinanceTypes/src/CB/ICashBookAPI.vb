' WCF contract that extends the cash-book receipts API with multi-company support: it lists the
' available references, then downloads the batches for one of them.
Imports System.ServiceModel
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace CB
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceKnownType(GetType(CBReceiptsBaseDTO))>
<ServiceKnownType(GetType(WarningMessageDTO))>
Public Interface ICashBookAPI
    Inherits ICBReceiptsAPI

    ''' <summary>
    ''' Lists the references; DownloadMultiCompanyBatches then takes a single reference id string.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function GetMultiCompanyReferences() As List(Of MultiCompanyReferenceDTO)

    ''' <summary>
    ''' Returns one CBReceiptsBaseDTO for the given reference id.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function DownloadMultiCompanyBatches(referenceId As String) As CBReceiptsBaseDTO

End Interface
End Namespace
