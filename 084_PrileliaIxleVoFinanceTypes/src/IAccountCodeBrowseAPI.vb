' WCF contract adding a permission-marked account code download to the finance browse operations;
' the known type lets AccountCodeBaseDTO instances travel.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.GL

<ServiceKnownType(GetType(AccountCodeBaseDTO))>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IAccountCodeBrowseAPI
    Inherits IFinanceBrowseAPI

    <OperationContract()>
    <CompanyPermissionRequired()>
    Function GetDataForDownload() As List(Of AccountCodeDownloadDTO)
End Interface
