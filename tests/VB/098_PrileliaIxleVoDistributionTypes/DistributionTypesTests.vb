Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales
Imports Xunit

Namespace IxleVoDistributionTypes

    Public Class DistributionTypesTests

        ' The download browse builds each code from the sales and stock G/L categories; the record
        ' must report that same code as its key.
        <Fact>
        Public Sub CostOfSaleCodeKeyJoinsTheCategories()
            Dim record As New CostOfSaleCodesDTO With {.SalesGLCategory = "10", .StockGLCategory = "20"}
            Assert.Equal("1020", record.Key)
        End Sub

        ' Receipts priced from CURRENT or LAST costs set the External mode, which reads the
        ' current costs; every other mode reads its own breakdown.
        <Fact>
        Public Sub ExternalCostModeReadsCurrentCosts()
            Dim costs As New ItemCosts()
            costs.Current.Total = 12
            costs.Standard.Total = 10
            costs.Expected.Total = 11
            costs.CostMode = ItemCosts.CostModeEnum.External
            Assert.Equal(12, costs.Costs.Total)
            costs.CostMode = ItemCosts.CostModeEnum.Expected
            Assert.Equal(11, costs.Costs.Total)
            costs.CostMode = ItemCosts.CostModeEnum.Standard
            Assert.Equal(10, costs.Costs.Total)
        End Sub

    End Class
End Namespace
