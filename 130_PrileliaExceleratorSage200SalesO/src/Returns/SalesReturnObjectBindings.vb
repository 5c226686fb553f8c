Imports Autofac
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Sage200.Browses.BaseBrowses
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Excelerator.Sage200.SalesOrder.Browses
Imports Prilelia.Excelerator.Sage200.Services.SalesOrder
Imports Prilelia.Excelerator.Sage200.Types.Browse
Imports Prilelia.Excelerator.Sage200.Types.Interfaces
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Returns

    ''' <summary>
    ''' The return module's client bindings (SalesReturnsExcelerator), which 035's Returns factory
    ''' loads after the return server bindings (069). The sales orders browse of the download
    ''' brings the picked orders back as returns.
    ''' </summary>
    Public Class SalesReturnObjectBindings
        Inherits SalesOrderModuleObjectBindings(Of ReturnDTO, ReturnItemDTO)

        Public Sub New()
            ' Passing False leaves the delivery date pickers off return sheets. The Returns type
            ' sets which SOP documents the print list shows.
            MyBase.New("SalesReturns", "Sage200SalesReturnsExcelerator", "returns", SalesOrderTypeEnum.Returns, False, "SOPQuotation", "Return", "SalesReturnsToPrint")
        End Sub

        ''' <summary>
        ''' The base registrations come first, and the return-specific ones follow.
        ''' </summary>
        Protected Overrides Sub Load(builder As ContainerBuilder)
            MyBase.Load(builder)
            ' The excelerator is built in a lambda rather than with RegisterType so that it can be
            ' handed a sales order browse. That browse is typed on the return DTOs, which is what
            ' lets picked orders come back as returns.
            builder.Register(Function(c)
                                 Dim sop = c.Resolve(Of ISOPBrowseServices)()
                                 Dim api = c.Resolve(Of ISalesReturnsAPI)()
                                 ' The browse searches and describes sales orders through the SOP
                                 ' browse services. Its document-number lookup is the return API's
                                 ' conversion call, so the rows it yields are ReturnDTOs.
                                 Dim salesOrders = New SalesOrderBrowse(Of ReturnDTO, ReturnItemDTO)(AddressOf sop.OrdersByFieldsAsObjects, AddressOf sop.GetSalesOrderMetadata,
                                                                                                   AddressOf api.GetSalesOrderAsReturnsByDocumentNumbers, c.Resolve(Of IBrowseServiceBaseParams)())
                                 Return New SalesReturnsExcelerator(c.Resolve(Of IOrderExceleratorServiceAggregate)(), salesOrders)
                             End Function).As(Of ExceleratorBase)().InstancePerLifetimeScope()
            builder.RegisterType(Of SalesReturnsExceleratorService)().As(Of ExceleratorServicesBase)()
            ' Unlike the quotation source, this one takes no extra metadata. Only the options
            ' service and the version function go in.
            builder.Register(Of IExcelMetaDataSource)(Function(c) New SalesReturnExcelMetadataSource(c.Resolve(Of IOptionsConfigurationService)(), SageVersion(c)))
            ' The IOrder browse looks up existing returns by document number, while the
            ' excelerator's browse above turns orders into returns.
            builder.Register(Function(c)
                                 Dim sop = c.Resolve(Of ISOPBrowseServices)()
                                 Dim api = c.Resolve(Of ISalesReturnsAPI)()
                                 Return New SalesReturnsBrowse(AddressOf sop.OrdersByFieldsAsObjects, AddressOf sop.GetSalesOrderMetadata, Nothing,
                                                               AddressOf api.GetReturnsByDocumentNumbers, c.Resolve(Of IBrowseServiceBaseParams)())
                             End Function).As(Of IOrder)()
            builder.RegisterType(Of SalesReturnDocumentLayoutBrowse)().As(Of IDocumentLayoutBrowse)()
        End Sub
    End Class

End Namespace
