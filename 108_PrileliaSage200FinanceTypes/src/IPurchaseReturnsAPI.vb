Imports System.ServiceModel
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder

''' <summary>
''' Purchase returns management API.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
<ServiceKnownType(GetType(PurchaseOrderBaseDTO))>
Public Interface IPurchaseReturnsAPI
    Inherits PurchaseOrder.IPurchaseOrderAPI

    ''' <summary>Gets information about the purchase order as a return by Document Number.</summary>
    <CompanyPermissionRequired()>
    Function GetPurchaseOrdersAsReturnsByDocumentNumbers(dataArgs As BrowseGetDataArgs) As List(Of OrderDTO)

End Interface
