Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types

Namespace CostOfSales
  ''' <summary>
  ''' CostOfSaleCodesBaseDTO is declared as a known type so that derived cost of sale DTOs serialize
  ''' through this contract.
  ''' </summary>
  <ServiceContract([Namespace]:="http://www.contracts.example/IxleVo")>
  <ServiceKnownType(GetType(CostOfSaleCodesBaseDTO))>
  Public Interface ICostOfSaleCodesBrowseAPI
    Inherits IFinanceBrowseAPI

    ' Get entire list of cost of sales plus
    ' Dynamic fields for required information
    <OperationContract>
    <CompanyPermissionRequired>
    Function GetAllData() As List(Of CostOfSaleCodesBrowseDTO)

  End Interface
End Namespace
