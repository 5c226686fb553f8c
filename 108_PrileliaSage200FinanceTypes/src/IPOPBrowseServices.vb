Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models
Imports System.ServiceModel

''' <summary>
''' This interface has no ServiceContract of its own, so its operations come on top of the
''' browse operations from Browse.IBrowseServerServices.
''' </summary>
Public Interface IPOPBrowseServices
    Inherits Browse.IBrowseServerServices

    ''' <summary>
    ''' Get list of purchase order metadata.
    ''' </summary>
    ''' <returns></returns>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function PurchaseOrdersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

    ''' <summary>
    ''' Get analysis codes.
    ''' </summary>
    ''' <returns></returns>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetAnalysisCodes(analysisCodeIndex As Int16) As Server.Types.AnalysisCodeDto

    ''' <summary>
    ''' Gets supplier price lists.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function SupplierPriceListByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

    ''' <summary>
    ''' Gets confirmations.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetConfirmations() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>
    ''' This member has no OperationContract and no CompanyPermissionRequired, so WCF does not
    ''' expose it as an operation of this contract.
    ''' </summary>
    Function GetPurchaseOrderMetadata() As List(Of BrowseMetadata)

    ''' <summary>
    ''' As with GetPurchaseOrderMetadata, there is no OperationContract here, so clients cannot
    ''' call it through the service.
    ''' </summary>
    Function GetSupplierPriceListMetadata() As List(Of BrowseMetadata)

End Interface
