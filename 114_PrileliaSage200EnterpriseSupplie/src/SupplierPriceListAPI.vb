' Exposes supplier price list operations, sending every call either through the portal object or
' straight to the inherited BusinessServerAPI. Each public method asks
' SageDetailsProvider.IsSageOnline and, when true, invokes the server method by name through
' GetPortalObject().CallMethod. Arguments go in an object array, or Nothing for parameterless
' methods. Otherwise the method calls BusinessServerAPI directly. Only Delete checks licensing,
' and it does so before any routing. It rejects an unlicensed product and caps demo licences at
' five codes. The licence service is built lazily once and reused, with its class picked by
' IsExcelerator.
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Framework.Licence
Imports Prilelia.API.Types
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Core
Imports Prilelia.Sage200.Finance.Server.Types.PriceList
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.Types.PriceList
Imports Prilelia.Sage200.SupplierPriceList.Server

''' <summary>
''' Price List API Implementation
''' </summary>
Public Class SupplierPriceListAPI

    Inherits BusinessAPI(Of SupplierPriceListServerAPI)
    Implements ISupplierPriceListAPI

    ''' <summary>
    ''' Cached licence service, set on the first LicenceServiceFactory call and returned unchanged
    ''' afterwards.
    ''' </summary>
    Private _apiLicence As LicenceService

#Region "Protected Methods"

    ''' <inheritdoc/>
    Protected Overrides Function LicenceServiceFactory() As LicenceService
        If _apiLicence Is Nothing Then
            ' The choice is made only once, so a later change in IsExcelerator does not swap the
            ' cached licence class.
            If Me.IsExcelerator Then
                _apiLicence = New SupplierPriceListExLicence()
            Else
                _apiLicence = New SupplierPriceListLicence()
            End If
        End If
        Return _apiLicence
    End Function

    ''' <inheritdoc/>
    Public Function Delete(supplierStockItemsFetchDTO As SupplierStockItemsFetchDTO) As Boolean Implements ISupplierPriceListAPI.Delete

        ' A failed licence check throws before the demo limit or any data access is reached.
        If Me.CheckLicence() = False Then
            Throw New PrileliaLicenceException("Supplier Price List Error: Product not licenced")
        End If

        ' Demo cap: five codes pass, while six raise the demo-exceeded event and then throw, so
        ' nothing is deleted.
        If IsDemoLicence _
            AndAlso supplierStockItemsFetchDTO.StockOrSupplierStockCodes.Count > 5 Then
            RaiseDemoLicenceExceededEvent()
            Throw New Exception(String.Format("{0} Error: Demo licences are limited to a maximum of {1} lines", "Supplier Price List", 5))
        End If

        If Me.SageDetailsProvider.IsSageOnline() Then
            ' NameOf ties the remote call to the server method's name, so renaming it there keeps
            ' this call in step. The DTO travels as a one-element argument array.
            Return Me.GetPortalObject().CallMethod(Me.BusinessServerAPI, NameOf(SupplierPriceListServerAPI.Delete), {supplierStockItemsFetchDTO})
        Else
            ' Local path: the same server method runs in-process with the DTO passed directly.
            Return Me.BusinessServerAPI.Delete(supplierStockItemsFetchDTO)
        End If

    End Function

    ''' <inheritdoc/>
    Public Function GetPriceSource() As List(Of CodeAndNameDTO) Implements ISupplierPriceListAPI.GetPriceSource

        If Me.SageDetailsProvider.IsSageOnline() Then
            ' Parameterless server methods are invoked remotely with Nothing in place of an
            ' argument array.
            Return Me.GetPortalObject().CallMethod(Me.BusinessServerAPI, NameOf(SupplierPriceListServerAPI.GetPriceSource), Nothing)
        Else
            Return Me.BusinessServerAPI.GetPriceSource()
        End If

    End Function

    ''' <inheritdoc/>
    Public Function GetStocks() As List(Of StockBrowseDTO) Implements ISupplierPriceListAPI.GetStocks

        If Me.SageDetailsProvider.IsSageOnline() Then
            Return Me.GetPortalObject().CallMethod(Me.BusinessServerAPI, NameOf(SupplierPriceListServerAPI.GetStocks), Nothing)
        Else
            Return Me.BusinessServerAPI.GetStocks()
        End If

    End Function

    ''' <inheritdoc/>
    Public Function GetSuppliers() As List(Of Sage200.Finance.Server.Types.SupplierBrowseDTO) Implements ISupplierPriceListAPI.GetSuppliers

        If Me.SageDetailsProvider.IsSageOnline() Then
            Return Me.GetPortalObject().CallMethod(Me.BusinessServerAPI, NameOf(SupplierPriceListServerAPI.GetSuppliers), Nothing)
        Else
            Return Me.BusinessServerAPI.GetSuppliers()
        End If

    End Function

    ''' <inheritdoc/>
    Public Function GetSupplierStockItems(supplierStockItemsFetchDTO As SupplierStockItemsFetchDTO) As SupplierPriceListDTO Implements ISupplierPriceListAPI.GetSupplierStockItems

        If Me.SageDetailsProvider.IsSageOnline() Then
            ' Single-fetch overload: the lone DTO is the only array element.
            Return Me.GetPortalObject().CallMethod(Me.BusinessServerAPI, NameOf(SupplierPriceListServerAPI.GetSupplierStockItems), {supplierStockItemsFetchDTO})
        Else
            Return Me.BusinessServerAPI.GetSupplierStockItems(supplierStockItemsFetchDTO)
        End If

    End Function

    ''' <inheritdoc/>
    Public Function GetSupplierStockItems(suppliersStockItemsFetchDTO As List(Of SupplierStockItemsFetchDTO)) As List(Of SupplierPriceListDTO) _
        Implements ISupplierPriceListAPI.GetSupplierStockItems

        If Me.SageDetailsProvider.IsSageOnline() Then
            ' Both GetSupplierStockItems overloads pass the same method name. Only the argument
            ' differs, here the whole list as one array element.
            Return Me.GetPortalObject().CallMethod(Me.BusinessServerAPI, NameOf(SupplierPriceListServerAPI.GetSupplierStockItems), {suppliersStockItemsFetchDTO})
        Else
            Return Me.BusinessServerAPI.GetSupplierStockItems(suppliersStockItemsFetchDTO)
        End If

    End Function

    ''' <inheritdoc/>
    Public Function GetLeadTimeUnits() As List(Of CodeAndNameDTO) Implements ISupplierPriceListAPI.GetLeadTimeUnits

        ' Same online-or-local routing as the other lookup methods, with no licence check.
        If Me.SageDetailsProvider.IsSageOnline() Then
            Return Me.GetPortalObject().CallMethod(Me.BusinessServerAPI, NameOf(SupplierPriceListServerAPI.GetLeadTimeUnits), Nothing)
        Else
            Return Me.BusinessServerAPI.GetLeadTimeUnits()
        End If

    End Function

#End Region

End Class
