' Provides the sales-order versions of a customer browse and of the order Excelerator. The browse
' fills the order header's Account, ShortName and AccountName ranges from customer fields, then
' adds the shared trader mappings. The Excelerator keeps the proxy as a sales-order API, fetches
' orders by document number through it and prints orders through a document-layout browse.
Imports Prilelia.Excelerator.Sage200.Finance.Browses
Imports Prilelia.Excelerator.Sage200.Finance.Browses.Order
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.BrowseSchema
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.DTO.Base.Models
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Interfaces

Namespace Prilelia.Excelerator.Sage200.Finance.SOP

    Public Class SOPCustomersBrowse(Of TOrder As SalesOrderDTOBase)
        Inherits CustomersBrowse

        Public Sub New(ByVal getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), ByVal settingsService As ISettingsService)
            MyBase.New(getDataFunc, metadataFunc, getDataFunc, settingsService, "SOPCustomersBrowse")
        End Sub

        ''' <summary>
        ''' A fresh map is built on each Get. Add throws if a trader mapping repeats one of the
        ''' three account keys added first.
        ''' </summary>
        Protected Overrides ReadOnly Property RangesAndFieldsToPopulate As Dictionary(Of String, String)
            Get
                Dim retVal As New Dictionary(Of String, String)
                retVal.Add(Utils.GetFullPropertyName(Of TOrder)(Function(x) x.Account), CustomerSchema.Reference)
                retVal.Add(Utils.GetFullPropertyName(Of TOrder)(Function(x) x.ShortName), CustomerSchema.ShortName)
                retVal.Add(Utils.GetFullPropertyName(Of TOrder)(Function(x) x.AccountName), CustomerSchema.Name)

                For Each item In New OrderRangeToFieldMappings().TradersViewMappings(Of TOrder)()
                    retVal.Add(item.Key, item.Value)
                Next

                Return retVal
            End Get
        End Property
    End Class

    Public Class Excelerator
        Inherits Excelerator(Of SalesOrderDTO, SalesOrderItemDTO, SalesOrderBaseDTO)
        ''' <summary>
        ''' The same proxy given to the base class is kept here under its sales-order type, for
        ''' calls that need that type.
        ''' </summary>
        Private _salesOrderAPI As Prilelia.Sage200.Finance.Types.SalesOrder.ISalesOrderAPI

        Public Sub New(ByVal proxy As Prilelia.Sage200.Finance.Types.SalesOrder.ISalesOrderAPI)
            MyBase.New(proxy)
            _salesOrderAPI = proxy
            ' Fixes the document type to sales orders for this Excelerator.
            DocumentType = SalesOrderTypeEnum.SalesOrders

        End Sub

        Protected Overrides Function GetOrdersByDocumentNumbers(ByVal dataArgs As OrderDataServiceArgs) As IEnumerable(Of SalesOrderDTO)
            ' Cast throws if any returned item is not a SalesOrderDTO.
            Return _salesOrderAPI.GetSalesOrdersByDocumentNumbers(dataArgs).Cast(Of SalesOrderDTO)()
        End Function

        ''' <summary>
        ''' Starts order printing with sales-order names for the order list, the document kind and
        ''' the layout.
        ''' </summary>
        Public Sub PrintSalesOrder()
            InternalOrderPrint(Of SODocumentLayoutBrowse) _
                ("SalesOrdersOrdersToPrint", "order", "SOPSalesOrder")
        End Sub

    End Class
End Namespace
