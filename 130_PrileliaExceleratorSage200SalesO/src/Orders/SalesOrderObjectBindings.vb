Imports Autofac
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Sage200.Browses.BaseBrowses
Imports Prilelia.Excelerator.Sage200.Browses.SOP
Imports Prilelia.Excelerator.Sage200.Services.SalesOrder
Imports Prilelia.Excelerator.Sage200.Types.Browse
Imports Prilelia.Excelerator.Sage200.Types.Interfaces
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.SalesOrder

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Orders

    ''' <summary>
    ''' The sales order module's client bindings, which 035's SalesOrder factory loads after the
    ''' Standard client bindings and the sales order server bindings (069).
    ''' </summary>
    Public Class SalesOrderObjectBindings
        Inherits SalesOrderModuleObjectBindings(Of SalesOrderDTO, SalesOrderItemDTO)

        ''' <summary>
        ''' "Sage200SalesOrderExcelerator" is the same string SalesOrderExcelerator returns as
        ''' ProgramName. Change both together.
        ''' </summary>
        Public Sub New()
            MyBase.New("SalesOrders", "Sage200SalesOrderExcelerator", "sales orders", SalesOrderTypeEnum.SalesOrder, True, "SOPOrder", "Sales Orders", "SalesOrdersToPrint")
        End Sub

        Protected Overrides Sub Load(builder As ContainerBuilder)
            ' The base registrations are made first. In Autofac the last registration of a service
            ' is its default, so the registrations below take precedence over any base
            ' registration of the same service.
            MyBase.Load(builder)
            ' InstancePerLifetimeScope gives one SalesOrderExcelerator per lifetime scope, shared
            ' by everything resolved in it.
            builder.RegisterType(Of SalesOrderExcelerator)().As(Of ExceleratorBase)().InstancePerLifetimeScope()
            builder.RegisterType(Of SalesOrderExceleratorService)().As(Of ExceleratorServicesBase)()
            ' The options service and SageVersion(c) are resolved each time the metadata source is
            ' built, not when the module loads.
            builder.Register(Of IExcelMetaDataSource)(Function(c) New SalesOrderExcelMetadataSource(c.Resolve(Of IOptionsConfigurationService)(), SageVersion(c)))
            ' The browse's delegates are bound to the sop and api instances resolved here. The
            ' browse is exposed only as IOrder.
            builder.Register(Function(c)
                                 Dim sop = c.Resolve(Of ISOPBrowseServices)()
                                 Dim api = c.Resolve(Of ISalesOrderAPI)()
                                 Return New SalesOrderBrowse(AddressOf sop.OrdersByFieldsAsObjects, AddressOf sop.GetSalesOrderMetadata,
                                                             AddressOf api.GetSalesOrdersByDocumentNumbers, c.Resolve(Of IBrowseServiceBaseParams)())
                             End Function).As(Of IOrder)()
            ' SODocumentLayoutBrowse is the IDocumentLayoutBrowse for this module.
            builder.RegisterType(Of SODocumentLayoutBrowse)().As(Of IDocumentLayoutBrowse)()
        End Sub
    End Class

End Namespace
