' Provides the common order API that answers lookup requests for order screens by handing each one
' to the typed order server API. Most lookups first check SageDetailsProvider.IsSageOnline. When
' it returns true, the call goes through GetPortalObject().CallMethod with the server API
' instance, the server method name as a string and an argument array, and the untyped result is
' cast back to the expected list type. Otherwise the server API method is called directly. Item
' deletion, price calculation, analysis codes, charges, addresses and confirmations are left to
' subclasses, while printing and PO generation return False unless overridden.
Imports System.Collections.Generic
Imports Prilelia.API.Framework
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.OrderProcessing
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core

Namespace OrderProcessing

    Public MustInherit Class OrderAPI(Of T As OrderServerAPI)
        Inherits Core.BusinessAPI(Of T)
        Implements Types.IOrderAPI

        ''' <summary>
        ''' Typed accessor for the order server api.
        ''' </summary>
        ''' <value>The order server api.</value>
        Protected ReadOnly Property aw() As OrderServerAPI
            Get
                ' Every forwarding method below goes through this cast, so BusinessServerAPI must
                ' hold an OrderServerAPI or each call throws InvalidCastException.
                Return CType(BusinessServerAPI, OrderServerAPI)
            End Get
        End Property

        <CacheResultByCompany()>
        Public Function GetProjectCodes() As List(Of ProjectCodeForBrowse)
            ' In the online branch the method is named by a string, so that string must match the
            ' server method exactly; Nothing is passed when the server method takes no arguments.
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetProjectCodes", Nothing), List(Of ProjectCodeForBrowse))
            End If
            Return aw.GetProjectCodes()
        End Function

        <CacheResultByCompany()>
        Public Function GetProjectItems(projectCode As String) As List(Of ProjectItemForBrowse)
            If SageDetailsProvider.IsSageOnline() Then
                ' The single code is wrapped in a one-element array so that it reaches the server
                ' method as its only argument.
                Return CType(GetPortalObject().CallMethod(aw, "GetProjectItems", {projectCode}), List(Of ProjectItemForBrowse))
            End If
            Return aw.GetProjectItems(projectCode)
        End Function

        <CacheResultByCompany()>
        Public Function GetCostCentres() As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetCostCentres", Nothing), List(Of CodeAndNameDTO))
            End If
            Return aw.GetCostCentres()
        End Function

        <CacheResultByCompany()>
        Public Function GetCountries() As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetCountries", Nothing), List(Of CodeAndNameDTO))
            End If
            Return aw.GetCountries()
        End Function

        <CacheResultByCompany()>
        Public Function GetDepartments() As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetDepartments", Nothing), List(Of CodeAndNameDTO))
            End If
            Return aw.GetDepartments()
        End Function
        <CacheResultByCompany()>
        Public Function GetDiscountAndSurcharge() As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetDiscountAndSurcharge", Nothing), List(Of CodeAndNameDTO))
            End If
            Return aw.GetDiscountAndSurcharge()
        End Function

        <CacheResultByCompany()>
        Public Function GetFulfilments() As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetFulfilments", Nothing), List(Of CodeAndNameDTO))
            End If
            Return aw.GetFulfilments()
        End Function

        <CacheResultByCompany()>
        Public Function GetMeasureUnits() As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetMeasureUnits", Nothing), List(Of CodeAndNameDTO))
            End If
            Return aw.GetMeasureUnits()
        End Function

        <CacheResultByCompany()>
        Public Function GetNominalAccounts() As List(Of NominalAccountBrowseDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetNominalAccounts", Nothing), List(Of NominalAccountBrowseDTO))
            End If
            Return aw.GetNominalAccounts()
        End Function

        <CacheResultByCompany()>
        Public Function GetPaymentMethods() As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetPaymentMethods", Nothing), List(Of CodeAndNameDTO))
            End If
            Return aw.GetPaymentMethods()
        End Function

        ''' <summary>
        ''' Unlike the lookups around it, this one has no CacheResultByCompany attribute; otherwise
        ''' it follows the same online or direct pattern, keyed by the stock code.
        ''' </summary>
        Public Function GetStockItemUnits(stockCode As String) As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetStockItemUnits", {stockCode}), List(Of CodeAndNameDTO))
            End If
            Return aw.GetStockItemUnits(stockCode)
        End Function

        <CacheResultByCompany()>
        Public Function GetStocks() As List(Of StockBrowseDTO)
            If SageDetailsProvider.IsSageOnline() Then
                Return CType(GetPortalObject().CallMethod(aw, "GetStocks", Nothing), List(Of StockBrowseDTO))
            End If
            Return aw.GetStocks()
        End Function

        <CacheResultByCompany()>
        Public Function GetTaxCodes() As List(Of TaxCodeDTO)
            If SageDetailsProvider.IsSageOnline() Then
                ' The name passed here is "TaxCodes", which matches the server method used in the
                ' direct branch rather than this method's own name.
                Return CType(GetPortalObject().CallMethod(aw, "TaxCodes", Nothing), List(Of TaxCodeDTO))
            End If
            Return aw.TaxCodes()
        End Function

        ''' <summary>
        ''' Has no online branch: the document status list always comes straight from the server
        ''' API, whatever IsSageOnline returns.
        ''' </summary>
        Public Function GetDocumentStatus() As List(Of CodeAndNameDTO) Implements Types.IOrderAPI.GetDocumentStatus
            Return aw.GetDocumentStatus()
        End Function


        <CacheResultByCompany()>
        Public Function GetWarehouses(stockCode As String) As List(Of CodeAndNameDTO)
            If SageDetailsProvider.IsSageOnline() Then
                ' The stock code is sent as the only element of the argument array, the same way
                ' the direct branch passes it.
                Return CType(GetPortalObject().CallMethod(aw, "GetWarehouses", {stockCode}), List(Of CodeAndNameDTO))
            End If
            Return aw.GetWarehouses(stockCode)
        End Function
        ''' <summary>
        ''' Ignores the batch and returns False unless a subclass overrides it; PurchaseOrderBaseAPI
        ''' overrides it to forward the batch to the server.
        ''' </summary>
        Public Overridable Function SaveAndGeneratorPO(ByVal batchDTO As IMainBusinessObject) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Although declared MustOverride, it is bound to the interface member here, so IOrderAPI
        ''' callers always reach the concrete subclass's override.
        ''' </summary>
        Public MustOverride Function DeleteOrderItems(dto As OrderDTO) As OrderDTO Implements Types.IOrderAPI.DeleteOrderItems

        Public MustOverride Function CalculatePrices(ByVal batchDTO As IMainBusinessObject) As IMainBusinessObject Implements Types.IOrderAPI.CalculatePrices

        Public Function PopulateStockItem(codes As List(Of String)) As List(Of StockBrowseDTO) Implements Types.IOrderAPI.PopulateStockItem
            ' Always forwarded directly to the server API, with no online branch.
            Return aw.PopulateStockItem(codes)
        End Function

        ''' <summary>
        ''' Being Private, it can only be reached through the IOrderAPI.GetStockItemDescription
        ''' interface member.
        ''' </summary>
        Private Function GetStockItemDescription(codes As List(Of String)) As List(Of StockBrowseDTO) Implements Types.IOrderAPI.GetStockItemDescription
            If SageDetailsProvider.IsSageOnline() Then
                ' The whole list travels as one element of the argument array; it is not spread
                ' into separate arguments.
                Return CType(GetPortalObject().CallMethod(aw, "GetStockItemDescription", {codes}), List(Of StockBrowseDTO))
            End If
            Return aw.GetStockItemDescription(codes)
        End Function

        ''' <summary>
        ''' Returns False without printing anything unless a subclass overrides it.
        ''' </summary>
        Public Overridable Function PrintOrders(documentNos As List(Of String), useLayout As String) As Boolean
            Return False
        End Function

        Public MustOverride Function GetAnalysisCodes(analysisCodeIndex As Integer) As AnalysisCodeDto

        Public MustOverride Function GetAdditionalCharges() As List(Of StockBrowseDTO)

        ''' <summary>
        ''' PurchaseOrderBaseAPI answers this with Nothing, so callers must allow for a missing list
        ''' rather than an empty one.
        ''' </summary>
        Public MustOverride Function GetAccountAddresses(name As String) As List(Of DeliveryAddressDTO)

        Public MustOverride Function GetConfirmations() As List(Of CodeAndNameDTO)

    End Class
End Namespace
