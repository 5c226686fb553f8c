' Declares two sales order processing contracts, both extending IOrderAPI. ISOPAPIBase fetches
' quotations, either as they are or as sales orders, by the document numbers in
' OrderDataServiceArgs, and prints documents with a chosen layout. ISalesOrderAPI inherits all of
' that and adds a lookup of sales orders by document number.
Imports System.ServiceModel
Imports WCFExtrasPlus.Wsdl.Documentation
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.DTO.Base

Namespace SalesOrder

    <ServiceContract(Namespace:="http://www.erpvendor.example/IxleVo")>
    <XmlComments>
    <ServiceKnownType(GetType(SalesOrderBaseDTO))>
    <ServiceKnownType(GetType(SalesOrderDTOBase))>
    Public Interface ISOPAPIBase
        Inherits IOrderAPI

        <CompanyPermissionRequired>
        Function GetQuotationsByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)

        ''' <summary>
        ''' Uses the same arguments as the plain quotation lookup but returns the quotations shaped
        ''' as sales orders.
        ''' </summary>
        <CompanyPermissionRequired>
        Function GetQuotationsAsSalesOrdersByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)

        <CompanyPermissionRequired>
        Function PrintItems(documentNos As List(Of String), useLayout As String) As Boolean

    End Interface

    ''' <summary>
    ''' Repeats the contract attributes and known types of ISOPAPIBase, because this interface is a
    ''' contract in its own right.
    ''' </summary>
    <ServiceContract(Namespace:="http://www.erpvendor.example/IxleVo")>
    <XmlComments>
    <ServiceKnownType(GetType(SalesOrderBaseDTO))>
    <ServiceKnownType(GetType(SalesOrderDTOBase))>
    Public Interface ISalesOrderAPI
        Inherits ISOPAPIBase

        ''' <summary>
        ''' Only this derived contract looks up sales orders directly.
        ''' </summary>
        <CompanyPermissionRequired>
        Function GetSalesOrdersByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)

    End Interface

End Namespace
