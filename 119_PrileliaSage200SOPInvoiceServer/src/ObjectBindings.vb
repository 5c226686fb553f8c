' Autofac wiring for the SOP invoice server: maps each service interface to its implementation,
' gives the message source the UK message map as its resource type, and builds the module access
' check through a factory lambda. StandardObjectBindings loads the shared server module first and
' then adds this module.
Imports System.Collections.Generic
Imports Autofac
Imports Autofac.Core
Imports Prilelia.API.Common
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice
Imports Prilelia.Sage200.SalesOrder.Server
Imports Prilelia.Sage200.Server.Types.Interfaces

Public Class ObjectBindings
    Inherits Autofac.Module

    Protected Overrides Sub Load(builder As ContainerBuilder)
        builder.RegisterType(Of SopInvoiceGenerator).As(Of ISopReport)
        builder.RegisterType(Of SalesInvoiceSDAO).As(Of ILedgerInvoiceSDAO)
        builder.RegisterType(Of Finance.Server.SOP.SalesOrdersDAO).As(Of Finance.Server.SOP.ISalesOrderSDAO)
        builder.RegisterType(Of SOPInvoiceServerAPI).As(Of Finance.Types.SOPInvoice.ISOPInvoiceAPI)

        builder.RegisterType(Of MessageSource)() _
            .As(Of IMessageSource) _
            .WithProperty("Resources", New List(Of Type) From {GetType(Global.Prilelia.Sage200.SalesOrder.Server.messageMapUK)})

        builder.Register(Of IModuleAccessCheck)(Function(c, p) New SOPInvoiceModuleAccessCheck())
    End Sub
End Class

Public Class StandardObjectBindings
    Inherits S200ServerModule

    Protected Overrides Sub Load(builder As ContainerBuilder)
        ' The base registrations go in first, so any service that ObjectBindings registers again
        ' gets the later registration, which Autofac uses by default.
        MyBase.Load(builder)
        builder.RegisterModule(Of ObjectBindings)()
    End Sub
End Class
