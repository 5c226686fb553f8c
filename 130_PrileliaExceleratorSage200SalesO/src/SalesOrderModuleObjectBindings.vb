Imports Autofac
Imports Autofac.Extras.AggregateService
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Sage200.Browses.Order
Imports Prilelia.Excelerator.Sage200.Browses.SOP
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Excelerator.Sage200.Finance.Printing
Imports Prilelia.Excelerator.Sage200.SalesOrder.Browses
Imports Prilelia.Excelerator.Sage200.Types.Interfaces
Imports Prilelia.Excelerator.Types.Browse
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Excelerator.UI.Printing
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.SalesOrder

Namespace Prilelia.Excelerator.Sage200.SalesOrder

    ''' <summary>
    ''' What the sales order, quotation and return modules' client bindings share on top of 019's
    ''' SOP bindings: the sheet service parameters, options, lookups, the line deletion browse and
    ''' printing. Each module adds its excelerator, sheet service, layout, document browse and
    ''' print layouts.
    ''' </summary>
    Public MustInherit Class SalesOrderModuleObjectBindings(Of THeader As SalesOrderDTOBase, TDetail As SalesOrderItemDTO)
        Inherits SOPCommonClientObjectBindings(Of THeader, TDetail)

        Private ReadOnly _applicationName As String
        Private ReadOnly _orderReplacementString As String
        Private ReadOnly _documentType As SalesOrderTypeEnum
        Private ReadOnly _deliveryDates As Boolean
        Private ReadOnly _defaultLayout As String
        Private ReadOnly _printCaption As String
        Private ReadOnly _printSettings As String

        ''' <param name="settingsPrefix">Starts the browses' settings file names, e.g. "SalesOrders".</param>
        ''' <param name="applicationName">Names the module's options.</param>
        ''' <param name="orderReplacementString">The documents as the options name them, e.g. "sales orders".</param>
        ''' <param name="documentType">The SOP document type the print list shows.</param>
        ''' <param name="deliveryDates">Whether the sheet takes the delivery date pickers.</param>
        ''' <param name="defaultLayout">The print layout used when none is picked.</param>
        ''' <param name="printCaption">Names the documents in the print list's caption.</param>
        ''' <param name="printSettings">The print list's settings file name.</param>
        Protected Sub New(settingsPrefix As String, applicationName As String, orderReplacementString As String, documentType As SalesOrderTypeEnum,
                          deliveryDates As Boolean, defaultLayout As String, printCaption As String, printSettings As String)
            MyBase.New(settingsPrefix, False)
            _applicationName = applicationName
            _orderReplacementString = orderReplacementString
            _documentType = documentType
            _deliveryDates = deliveryDates
            _defaultLayout = defaultLayout
            _printCaption = printCaption
            _printSettings = printSettings
        End Sub

        Protected Overrides Sub Load(builder As ContainerBuilder)
            builder.RegisterModule(Of FinanceObjectBindings)()
            MyBase.Load(builder)
            builder.RegisterAggregateService(Of IExceleratorServicesBaseParams)()

            builder.Register(Function(c) New SalesOrderOptionsService(_applicationName, _orderReplacementString)).As(Of IOptionsConfigurationService)().InstancePerLifetimeScope()
            builder.Register(Function(c) New SalesOrderAddBrowseObjects(Of THeader, TDetail)(c.Resolve(Of ISOAddBrowseObjectsParams(Of THeader, TDetail))(), _deliveryDates)).As(Of IAddExcelBrowseMetaData)()
            builder.RegisterType(Of SalesOrderDetailsBrowse(Of TDetail))().As(Of OrderDetailsBrowse)()

            builder.Register(Function(c) New SOPDocumentItemPrint(Of THeader)(c.Resolve(Of IDocumentLayoutItemPrintParams)(), CType(c.Resolve(Of IBusinessAPI)(), ISOPAPIBase),
                                                                         _defaultLayout, _printCaption)).As(Of IItemPrint)()
            builder.Register(Function(c)
                                 Dim sop = c.Resolve(Of ISOPBrowseServices)()
                                 Dim documentType = _documentType
                                 Return New PrintItemSelection(AddressOf sop.OrdersByFieldsAsObjects, AddressOf sop.GetSalesOrderMetadata,
                                                               c.Resolve(Of IBrowseExceleratorBaseParams)(), _printSettings,
                                                               Function() New SalesOrderDataServiceArgs(documentType, False))
                             End Function)
        End Sub

        ''' <summary>The Sage version the layouts ask for, read each time.</summary>
        Protected Shared Function SageVersion(c As IComponentContext) As Func(Of Integer)
            Dim sageApp = c.Resolve(Of ISageApplication)()
            Return Function() sageApp.SageVersion
        End Function
    End Class

End Namespace
