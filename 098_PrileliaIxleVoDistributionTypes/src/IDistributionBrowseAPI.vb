' WCF service contract that inherits IFinanceBrowseAPI and adds twelve read-only browse
' operations, each returning a list of DTOs. Every operation requires CompanyPermissionRequired.
' Only GetPriceLists and GetAnalysisCodesF also carry CacheResultByCompany, so only those two
' results are marked for caching per company.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Finance.Types.PR

''' <summary>
''' The contract namespace matches the other contracts here, so their operations share one XML
''' namespace on the wire.
''' </summary>
<ServiceContract([Namespace]:="http://www.contracts.example/IxleVo")>
Public Interface IDistributionBrowseAPI
  Inherits IFinanceBrowseAPI

  ' Browse lists

  <OperationContract>
  <CacheResultByCompany>
  <CompanyPermissionRequired>
  Function GetPriceLists() As List(Of PriceListDTO)

  <OperationContract>
  <CacheResultByCompany>
  <CompanyPermissionRequired>
  Function GetAnalysisCodesF() As List(Of StkwhDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetStockCodes() As List(Of StockCodeBrowseDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetStockUnits() As List(Of STUnitDDTO)

  ''' <summary>
  ''' GetPackages and GetVATTypes both return CECenacodeDTO, so the operation called, not the
  ''' element type, decides what a list holds.
  ''' </summary>
  <OperationContract>
  <CompanyPermissionRequired>
  Function GetPackages() As List(Of CECenacodeDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetProductGroups() As List(Of StkpgDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetReplenishCategories() As List(Of ReplenishCategoryDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetStockBins() As List(Of StockBinBrowseDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetVATTypes() As List(Of CECenacodeDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetStockGLCategories() As List(Of STnlrefDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetSalesGLCategories() As List(Of OPCosmDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetExpenseCodes() As List(Of PRExpRevDTO)

End Interface
