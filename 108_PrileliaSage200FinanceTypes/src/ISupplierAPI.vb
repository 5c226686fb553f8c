' Supplier contract that inherits the trader lookups of ITraderAPI, typed to SupplierDTO. It adds
' GetSupplierDetail, which has no OperationContract attribute and so is not published as a WCF
' operation.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Sage200.Types.Browse
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes

<ServiceContract(Namespace:="http://www.erpservices.example/IxleVo"), ServiceKnownType(GetType(SupplierBaseDTO))>
Public Interface ISupplierAPI
    Inherits ITraderAPI(Of SupplierDTO)

    <CompanyPermissionRequired>
    Function GetSupplierDetail(masterDataServiceArgs As MasterDataServiceArgs) As List(Of SupplierDTO)

End Interface
