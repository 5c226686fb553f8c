' Declares the manufacturing contract on top of IStockAPI. It supplies the code lists for
' replenishment rules, recommendation locations and component replenishments, and each list
' requires company permission.
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base
Imports System.ServiceModel

Namespace Stock

    <ServiceContract(Namespace:="http://www.erpvendor.example/IxleVo")>
    Public Interface IManufacturingAPI
        Inherits IStockAPI

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetReplenishmentRules() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetRecommendationLocations() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetComponentReplenishments() As List(Of CodeAndNameDTO)
    End Interface
End Namespace
