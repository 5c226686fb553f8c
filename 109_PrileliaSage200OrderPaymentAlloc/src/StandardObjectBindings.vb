' Registers the base server module's services first, then adds the sales ledger allocation module
' and the order payment allocation module on top.
Imports Prilelia.Sage200.Finance.Server

Public Class StandardObjectBindings
    Inherits S200ServerModule

    Protected Overrides Sub Load(builder As Autofac.ContainerBuilder)
        MyBase.Load(builder)

        builder.RegisterModule(New Sage200.SalesLedgerAllocation.Server.SalesLedgerAllocationObjectBindings())
        builder.RegisterModule(New OrderPaymentAllocationObjectBindings())

    End Sub
End Class
