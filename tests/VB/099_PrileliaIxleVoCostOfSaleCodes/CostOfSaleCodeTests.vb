Imports Prilelia.IxleVo.CostOfSaleCodes
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales
Imports Xunit

Namespace IxleVoCostOfSaleCodes

    ''' <summary>
    ''' Classes in the "IxleVo company" collection run one after another, never in parallel, so they
    ''' do not collide on the demo database.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class CostOfSaleCodeTests
        Implements IClassFixture(Of CodesCompany)

        Private ReadOnly _company As CodesCompany
        Private ReadOnly _api As CostOfSaleCodesAPI

        Public Sub New(company As CodesCompany)
            _company = company
            ' xUnit builds a new instance for each test, so the licence is reset to licensed
            ' before each one. UnlicensedSaveIsRefused turns it off on the shared fixture.
            _company.Licence.Summary.IsLicenced = True
            _api = company.GetObject(Of CostOfSaleCodesAPI)("CostOfSaleCodesAPI")
        End Sub

        ''' <summary>
        ''' Wraps the codes as the children of one batch DTO, the shape Save and Validate take.
        ''' </summary>
        Private Shared Function Codes(ParamArray items As CostOfSaleCodesDTO()) As CostOfSaleCodesBaseDTO
            Dim result As New CostOfSaleCodesBaseDTO()
            For Each item In items
                DirectCast(result.Children, CostOfSaleCodesList).Add(item)
            Next
            Return result
        End Function

        <Fact>
        Public Sub CodesAreListedAndDownloaded()
            Dim listed = Assert.Single(_company.GetObject(Of ICostOfSaleCodesBrowseAPI)("CostOfSaleCodesBrowseAPI").GetAllData())
            ' A code's key is its sales category followed by its stock category, so "A" + "W"
            ' gives "AW".
            Assert.Equal("AW", listed.SalesGLCategory & listed.StockGLCategory)
            Dim code = Assert.Single(_api.GetData(New List(Of String) From {"AW"}))
            ' Trimmed so that padding on the stored value does not affect the comparison.
            Assert.Equal("100-5000", code.CostOfSalesAccount.Trim())
        End Sub

        <Fact>
        Public Sub NewCodeIsSavedAndReadBack()
            Dim saved = _api.Save(Codes(New CostOfSaleCodesDTO() With {.SalesGLCategory = "B", .StockGLCategory = "W", .Description = "Retail sales of widgets",
                                                                      .CostOfSalesAccount = "100-2200", .SalesAccount = "200-4000", .SourceId = 1}))
            Assert.Empty(saved.ErrorList)
            Assert.Equal("200-4000", Assert.Single(_api.GetData(New List(Of String) From {"BW"})).SalesAccount.Trim())
        End Sub

        <Fact>
        Public Sub BadCodesComeBackPerRowAndAnExistingCodeIsAWarning()
            ' Errors come back in one list. Each is tied to its row by SourceId.
            Dim errors = _api.Validate(Codes(
                New CostOfSaleCodesDTO() With {.SalesGLCategory = "C", .StockGLCategory = "W", .SalesAccount = "100-9999", .SourceId = 2},
                New CostOfSaleCodesDTO() With {.SourceId = 3},
                New CostOfSaleCodesDTO() With {.SalesGLCategory = "A", .StockGLCategory = "W", .Description = "Changed", .SourceId = 4}))
            ' Row 2's sales account fails a check whose IDs start with "SalesAccountValidator.".
            Assert.Contains(errors, Function(e) e.SourceId = 2 AndAlso e.MessageId.StartsWith("SalesAccountValidator."))
            ' Row 3 has no categories, so it has no code at all.
            Assert.Contains(errors, Function(e) e.SourceId = 3 AndAlso e.MessageId = "CostOfSalesCodeAPI.CostOfSalesCodeMissing")
            ' "AW" already exists, so saving over it is a warning, not an error.
            Assert.Contains(errors, Function(e) e.SourceId = 4 AndAlso TypeOf e Is Prilelia.DTO.Base.WarningMessageDTO AndAlso e.MessageId = "CostOfSalesCodeAPI.CostOfSalesCodeAlreadyExist")
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Summary.IsLicenced = False
            ' The gate throws before anything is written.
            Assert.ThrowsAny(Of Exception)(Sub() _api.Save(Codes(New CostOfSaleCodesDTO() With {.SalesGLCategory = "D", .StockGLCategory = "W", .SourceId = 1})))
            ' The licence is restored first so that GetData can run. The empty result shows that
            ' DW was never stored.
            _company.Licence.Summary.IsLicenced = True
            Assert.Empty(_api.GetData(New List(Of String) From {"DW"}))
        End Sub
    End Class
End Namespace
