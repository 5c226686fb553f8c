' WCF browse contract with one posting-code download operation; unlike every other browse
' operation in these contracts, it carries no CacheResultByCompany.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.GL

<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceKnownType(GetType(PostingCodeBaseDTO))>
Public Interface IPostingCodeBrowseAPI
    Inherits IFinanceBrowseAPI

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetDataForDownload() As List(Of PostingCodeDownloadDTO)

End Interface
