' WCF contract adding a permission-marked cost centre download to the finance browse operations;
' the known type lets CostCentreBaseDTO instances travel.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.GL

<ServiceKnownType(GetType(CostCentreBaseDTO))>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface ICostCentreBrowseAPI
    Inherits IFinanceBrowseAPI

    <OperationContract()>
    <CompanyPermissionRequired()>
    Function GetDataForDownload() As List(Of CostCentreDownloadDTO)
End Interface
