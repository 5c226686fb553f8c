Namespace Global.Prilelia.IxleVo.Common.Types
    ''' <summary>
    ''' The ERP module a DAO works in. Each module can have its own table prefix in the connection
    ''' (SageModuleConfig); a module without one reads the tables unprefixed.
    ''' </summary>
    Public Enum SageModules
        NA
        SE
        Finance
        Financials
        FIN
        EnterpriseFinance
        GL
        NominalLedger
        SalesLedger
        AR
        Sales
        PurchaseLedger
        AP
        PL
        Plinv
        Purchase
        SalesPurchase
        SageLedger
        Cash
        Ce
        Projects
        Stock
        ST
        STK
        Distribution
        PurchaseOrders
        PurchaseOrdering
        PurchaseOrderProcessing
        Order
        Order_Processing
        PaymentManagement
        Manufacturing
        IM
        EN
    End Enum

    ''' <summary>
    ''' The table prefix configured for one module.
    ''' </summary>
    Public Class SageModuleConfig
        Public Property ModuleName As SageModules
        Public Property ModulePrefix As String
    End Class

    ''' <summary>
    ''' Module configurations keyed by module, so a DAO finds its prefix with Contains and Item.
    ''' </summary>
    Public Class SageModuleConfigList
        Inherits System.Collections.ObjectModel.KeyedCollection(Of SageModules, SageModuleConfig)

        Protected Overrides Function GetKeyForItem(item As SageModuleConfig) As SageModules
            Return item.ModuleName
        End Function
    End Class
End Namespace
