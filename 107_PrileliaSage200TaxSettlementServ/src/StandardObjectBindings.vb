Imports Autofac
Imports Autofac.Extras.DynamicProxy
Imports Prilelia.API.Common
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.TaxSettlement.Server.Validation

Namespace Global.Prilelia.Sage200.TaxSettlement.Server

    ''' <summary>
    ''' The tax settlement server module that 035's factory loads: the base server registrations,
    ''' the sales ledger allocation module whose customers, allocations, access check and licence
    ''' the credit notes use, then the tax settlement validators and API.
    ''' </summary>
    Public Class StandardObjectBindings
        Inherits S200ServerModule

        Protected Overrides Sub Load(builder As ContainerBuilder)
            MyBase.Load(builder)
            builder.RegisterModule(New SalesLedgerAllocation.Server.SalesLedgerAllocationObjectBindings())

            ' The validators and their groups, each by its own type.
            builder.RegisterAssemblyTypes(GetType(TaxSettlementValidatorGroup).Assembly).Where(Function(t) t.Namespace = GetType(TaxSettlementValidatorGroup).Namespace)
            builder.RegisterType(Of MessageSource)().As(Of IMessageSource)().WithProperty("Resources", New List(Of Type) From {GetType(ledgerMessageMapUK), GetType(LedgerAllocationMessageMapUK)})
            builder.RegisterType(Of TaxSettlementMetaDataSource)().As(Of Global.Prilelia.API.Types.Interfaces.IMetaDataSource)()
            builder.RegisterType(Of TaxSettlementCreditNoteServerAPI)() _
                .As(Of ITaxSettlementCreditNoteAPI, Global.Prilelia.Sage200.Types.Interfaces.IS200BusinessAPI, Global.Prilelia.API.Types.Interfaces.IBusinessAPI)() _
                .EnableInterfaceInterceptors() _
                .InstancePerLifetimeScope()
        End Sub
    End Class

End Namespace
