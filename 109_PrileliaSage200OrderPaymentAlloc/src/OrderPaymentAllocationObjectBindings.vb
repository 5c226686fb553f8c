' Registers the order payment allocation services with Autofac: five item validators, a validator
' group built from them, the allocation history API, the sales orders DAO, the server API, the
' sales ledger allocation API and a message source. OrderPaymentAllocationServerAPI's constructor
' takes the validator group, the ledger allocation API and the history API, so all three must be
' registered here.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.OrderPayAllocHistory
Imports Prilelia.Sage200.Finance.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.OrderPaymentAllocation.Server.Validators
Imports Prilelia.Sage200.SalesLedgerAllocation.Server
Imports Prilelia.Sage200.Server

Public Class OrderPaymentAllocationObjectBindings
    Inherits Autofac.Module

    Protected Overrides Sub Load(builder As Autofac.ContainerBuilder)
        builder.RegisterType(Of RequiredValidator)()
        builder.RegisterType(Of ExternalIDValidator)()
        builder.RegisterType(Of PaymentMethodValidator)()
        builder.RegisterType(Of AllocateToOrderValidator)()
        builder.RegisterType(Of AllocateToInvoiceValidator)()
        ' The server API receives this group as its IDTOValidatorGroup. The container c is passed
        ' so the listed validator types, each registered just above, can be supplied.
        builder.Register(Of IDTOValidatorGroup)(Function(c, p) S200ObjectBindings.CreateValidatorGroup({GetType(RequiredValidator), GetType(ExternalIDValidator), GetType(PaymentMethodValidator),
                                                                                           GetType(AllocateToOrderValidator), GetType(AllocateToInvoiceValidator)}, c))
        builder.RegisterType(Of SopOrderPayAllocHistoryAPI)()
        builder.RegisterType(Of Finance.Server.SOP.SalesOrdersDAO)().As(Of Finance.Server.SOP.ISalesOrderSDAO, Finance.Server.SOP.ISOPDAOBase)()
        builder.RegisterType(Of OrderPaymentAllocationServerAPI)().As(Of IOrderPaymentAllocationAPI, Types.Interfaces.IS200BusinessAPI)()
        ' Registered under three service types. The server API's ISalesLedgerAllocationAPI
        ' parameter resolves to this type, and PropertiesAutowired fills its settable properties
        ' from the container.
        builder.RegisterType(Of SalesLedgerAllocationServerAPI)().As(Of API.Common.BusinessAPI)().As(Of Types.Interfaces.IS200BusinessAPI)().As(Of Finance.Types.SalesLedger.Allocation.ISalesLedgerAllocationAPI)().PropertiesAutowired()
        ' Sets the Resources property to three message map types, used as the sources of message
        ' text.
        builder.RegisterType(Of API.Common.MessageSource)().As(Of API.Common.IMessageSource)().WithProperty("Resources",
                                                                    New List(Of Type) From {
                                                                        GetType(Finance.Server.ledgerMessageMapUK),
                                                                        GetType(Finance.Server.LedgerAllocationMessageMapUK),
                                                                        GetType(messageMapUK)})
    End Sub
End Class
