' WCF browse contract for customer screens with a single price-list lookup, marked with
' CompanyPermissionRequired and CacheResultByCompany.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Customer
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface ICustomerBrowseApi
    Inherits IFinanceBrowseAPI

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetPriceLists() As List(Of PriceListDTO)

End Interface
End Namespace
