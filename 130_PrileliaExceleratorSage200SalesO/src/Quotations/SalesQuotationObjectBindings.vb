Imports Autofac
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Sage200.Browses.BaseBrowses
Imports Prilelia.Excelerator.Sage200.SalesOrder.Browses
Imports Prilelia.Excelerator.Sage200.SalesOrder.MetaData
Imports Prilelia.Excelerator.Sage200.Services.SalesOrder
Imports Prilelia.Excelerator.Sage200.Types.Browse
Imports Prilelia.Excelerator.Sage200.Types.Interfaces
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Quotations

    ''' <summary>
    ''' The quotation module's client bindings (SalesQuotationExcelerator, with the CRM opportunity
    ''' ranges), which 035's Quotations factory loads before the quotation server bindings (069).
    ''' </summary>
    Public Class SalesQuotationObjectBindings
        Inherits SalesOrderModuleObjectBindings(Of QuotationDTO, QuotationItemDTO)

        Public Sub New()
            ' The arguments are the settings prefix, options name, document wording, print list
            ' type, delivery date flag (True, so quotation sheets get the delivery date pickers),
            ' default print layout, print caption and print list settings file.
            MyBase.New("SalesQuotations", "Sage200SalesQuotationExcelerator", "quotations", SalesOrderTypeEnum.Quotation, True, "SOPQuotation", "Quotation", "SalesQuotationsQuotationsToPrint")
        End Sub

        ''' <summary>
        ''' The base Load runs first, so its shared registrations exist before the quotation ones.
        ''' Where a service is registered twice, Autofac resolves the later registration.
        ''' </summary>
        Protected Overrides Sub Load(builder As ContainerBuilder)
            MyBase.Load(builder)
            ' With one excelerator per lifetime scope, everything resolved in the same scope
            ' shares the same sheet state.
            builder.RegisterType(Of SalesQuotationExcelerator)().As(Of ExceleratorBase)().InstancePerLifetimeScope()
            builder.RegisterType(Of SalesQuotationExceleratorService)().As(Of ExceleratorServicesBase)()
            ' The options service is the per-scope one from the base bindings. SageVersion hands
            ' over a function rather than a number, so the version is read when the layouts ask
            ' for it. Only this module's metadata source takes the opportunity metadata.
            builder.Register(Of IExcelMetaDataSource)(Function(c) New SalesQuotationExcelMetadataSource(c.Resolve(Of IOptionsConfigurationService)(), SageVersion(c), New OpportunityMetaData()))
            ' The delegates are bound to the sop and api instances resolved here. Each IOrder
            ' resolve therefore builds a browse over the services of the current scope.
            builder.Register(Function(c)
                                 Dim sop = c.Resolve(Of ISOPBrowseServices)()
                                 Dim api = c.Resolve(Of ISalesQuotationAPI)()
                                 ' Document numbers picked in this browse are fetched through the
                                 ' quotation API.
                                 Return New SalesQuotationsBrowse(AddressOf sop.OrdersByFieldsAsObjects, AddressOf sop.GetSalesOrderMetadata, Nothing,
                                                                  AddressOf api.GetQuotationsByDocumentNumbers, c.Resolve(Of IBrowseServiceBaseParams)())
                             End Function).As(Of IOrder)()
            builder.RegisterType(Of SalesQuoteDocumentLayoutBrowse)().As(Of IDocumentLayoutBrowse)()
        End Sub
    End Class

End Namespace
