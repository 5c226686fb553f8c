' Declares the purchase order contract, which extends IOrderAPI with landed cost types, lookup of
' an order by an external identifier, and printing by document number. Both the base and the full
' purchase order DTOs are registered as known types.
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.DTO.Base

Namespace PurchaseOrder

    <ServiceContract(Namespace:="http://www.erpvendor.example/IxleVo")>
    <ServiceKnownType(GetType(PurchaseOrderBaseDTO))>
    <ServiceKnownType(GetType(PurchaseOrderDTO))>
    Public Interface IPurchaseOrderAPI
        Inherits IOrderAPI


        ''' <summary>
        ''' The result is a delegate, so callers must invoke it to obtain the code list.
        ''' </summary>
        <CompanyPermissionRequired>
        Function GetLandedCostTypes() As Func(Of List(Of CodeAndNameDTO))

        ''' <summary>
        ''' fieldName names the field to match and value is the text to match it against; a single
        ''' order comes back.
        ''' </summary>
        <CompanyPermissionRequired>
        Function GetPurchaseOrderByExternalId(fieldName As String, value As String) As OrderDTO

        <CompanyPermissionRequired>
        Function PrintOrders(documentNos As List(Of String), useLayout As String) As Boolean

    End Interface
End Namespace
