' WCF contract with one operation that takes aged-debtors parameters and returns the extract as a
' MainBusinessDTO.
Imports System.ServiceModel
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace AgedCreditorsDebtors
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IAgedDebtorsAPI
    Inherits IBusinessAPI

    <OperationContract>
    <CompanyPermissionRequired>
    Function ExtractFromSage(parameters As AgedDebtorsParameters) As MainBusinessDTO

End Interface
End Namespace
