Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Validation.GL
Imports Prilelia.IxleVo.Finance.Common.Validation.PeriodDates
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Xunit

Namespace IxleVoFinance

    ''' <summary>
    ''' No class fixture is used here. The collection fixture builds CompanyDatabase once and passes
    ''' it to this constructor, so only the shared finance definitions are loaded.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class FinanceJobTests
        Private ReadOnly _company As CompanyDatabase

        Public Sub New(company As CompanyDatabase)
            _company = company
        End Sub

        <Fact>
        Public Sub LookUpsListTheCompanysCodes()
            Dim browse = _company.GetObject(Of FinanceBrowseAPI)("FinanceBrowseAPI")
            ' The VAT codes are sorted before comparing, while the VAT types are compared in the
            ' order they are returned.
            Assert.Equal({"1", "2", "3"}, browse.GetVATCodes().Select(Function(c) c.VatCode).OrderBy(Function(c) c))
            Assert.Equal({"DOM", "EU", "EXP"}, browse.GetVATType().Select(Function(c) c.Code))
            Assert.Contains("EUR", browse.GetCurrencyCodes().Select(Function(c) c.CurrencyCode))
            Assert.Contains("100-4000", browse.GetNominalCodes().Select(Function(c) c.Code))
        End Sub

        <Fact>
        Public Sub PeriodsOpenForPostingAreTheCurrentOneAndItsNeighbours()
            Dim periods = _company.GetObject(Of NLValidPeriod)("NLValidPeriod")
            ' Periods 2 and 4 of 2026 are open and period 5 is not, so the allowed dates run from
            ' 1 Feb to 30 Apr 2026: the current period 3 with one neighbour on each side.
            Assert.True(periods.CheckPeriodInRange(New FinancialPeriod(2, 2026)).InRange)
            Assert.True(periods.CheckPeriodInRange(New FinancialPeriod(4, 2026)).InRange)
            Assert.False(periods.CheckPeriodInRange(New FinancialPeriod(5, 2026)).InRange)
            Dim range = periods.GetAllowedDateRange()
            Assert.Equal(New Date(2026, 2, 1), range.StartDate)
            Assert.Equal(New Date(2026, 4, 30), range.EndDate)
        End Sub

        <Fact>
        Public Sub GLCodesAreCheckedAgainstTheStructureAndTheNominalLedger()
            Dim validator = _company.GetObject(Of ValidGLCode)("ValidGLCode")
            Dim options As New ValidGLCodeOptions()
            Dim code As New SLInvoiceDetailDTO() With {.NominalCode = "1004000"}
            ' A null result means the code is valid. The unformatted 1004000 is rewritten in place
            ' to the structured 100-4000, and its account part 4000 is set on AccountCode.
            Assert.Null(validator.Validate(code, options))
            Assert.Equal("100-4000", code.NominalCode)
            Assert.Equal("4000", code.AccountCode)

            ' A code missing from the nominal ledger and a code whose posting code is suspended
            ' each return a message object instead of null.
            Assert.Equal("GLCodeNotFound", validator.Validate(New SLInvoiceDetailDTO() With {.NominalCode = "100-9999"}, options).MessageId)
            Assert.Equal("PostingCodeSuspended", validator.Validate(New SLInvoiceDetailDTO() With {.NominalCode = "100-5000"}, options).MessageId)
        End Sub

        <Fact>
        Public Sub WarehouseProductsAreListedWithTheirDescriptions()
            ' Made as a "SageDAO" object definition makes it (its constructor is not public).
            Dim dao = DirectCast(Activator.CreateInstance(GetType(Data.WarehouseProductDAO), True), Data.WarehouseProductDAO)
            ' The template, cache and configuration are taken from the same context, so the DAO
            ' reads the freshly reset database.
            dao.AdoTemplate = _company.GetObject(Of Spring.Data.Generic.AdoTemplate)("SageAdoTemplate")
            dao.SageCompanyCache = _company.GetObject(Of Spring.Caching.ICache)("SageCompanyCache")
            dao.SageConfig = _company.GetObject(Of Prilelia.IxleVo.Common.Types.Interfaces.ISageConfiguration)("SageConfig")
            ' Each product is flattened to warehouse, product and description and then sorted, so
            ' the comparison does not depend on query order.
            Assert.Equal({"01 GADGET Gadget", "01 WIDGET Widget"}, dao.GetData().Select(Function(p) p.Warehouse & " " & p.Product & " " & p.Description).OrderBy(Function(p) p))
        End Sub

        <Fact>
        Public Sub VATIsWorkedOutFromTheCodesRate()
            Dim vat = _company.GetObject(Of VATAllocationService)("VATAllocationService")
            Dim batch As New SLInvoiceBatchDTO()
            Dim invoice = batch.CreateItem()
            ' Rate 1 with the operator * and 2 decimal places makes base and currency values equal
            ' and rounds to two places.
            invoice.AccountBaseCurrConv = New CurrencyConvDTO() With {.ExchangeRate = 1, .ConversionOperator = "*", .DecimalPlaces = 2}
            Dim line = invoice.CreateDetail()
            line.VATCode = "3"
            line.CurrencyValue = 80.35
            line.GoodsVATIndicator = "G"
            vat.PopulateVATData(line)
            Dim item = Assert.Single(line.VATData)
            ' Code 3 gives 5%, so 80.35 × 0.05 = 4.0175 unrounded. RoundVATItem, called after the
            ' account's conversion settings are given to the service, yields 4.02.
            Assert.Equal(4.0175, item.CurrVATAmount, 6)
            vat.AccountBaseCurrConv = invoice.AccountBaseCurrConv
            vat.RoundVATItem(item)
            Assert.Equal(4.02, item.RoundCurrVatAmount, 6)
            Assert.Equal(5.0, line.VATPercentage)

            ' An entered VAT total of 6.00 is shared over the lines in proportion to their VAT.
            Dim second = invoice.CreateDetail()
            second.VATCode = "3"
            second.CurrencyValue = 19.65
            second.GoodsVATIndicator = "G"
            vat.PopulateVATData(second)
            vat.RoundVATItem(second.VATData(0))
            invoice.VATSummaryList = New ListVatItemsByVatCode()
            For Each detail In invoice.Details
                invoice.VATSummaryList.Add(CType(detail.VATData(0).Clone(), VATItemDTO))
            Next
            ' The 6.00 is split in proportion to the lines' VAT of about 4.02 and 0.98 (19.65 × 5%
            ' = 0.9825), a total of 5.00. That gives 6 × 4.02 / 5 ≈ 4.82 and 6 × 0.98 / 5 ≈ 1.18.
            vat.ApportionVATCodeTotals(invoice, 6.0)
            Assert.Equal({4.82, 1.18}, invoice.Details.Select(Function(d) Math.Round(d.VATData(0).RoundCurrVatAmount, 2)))

            line.VATCode = "9"
            ' Code 9 is not among the company's codes 1 to 3, so populating VAT data must throw.
            Assert.Throws(Of Prilelia.IxleVo.Finance.Common.Exceptions.VATCodeNotFoundException)(Sub() vat.PopulateVATData(line))
        End Sub

        <Fact>
        Public Sub BatchNumbersSkipNumbersAlreadyAuditedAndAreRemembered()
            Dim numbers As New SalesBatchNumber() With {
                .AdoTemplate = _company.GetObject(Of Spring.Data.Generic.AdoTemplate)("SageAdoTemplate"),
                .SageConfig = _company.GetObject(Of Prilelia.IxleVo.Common.Types.Interfaces.ISageConfiguration)("SageConfig"),
                .SystemKeyDAO = _company.GetObject(Of Prilelia.IxleVo.Common.Types.Interfaces.ISystemKeyDAO)("SystemKeyDAO")}
            ' On the reset data the first number is SI0043. SLLASTINV is left at 0043, so the
            ' second call gives SI0044; this test moves the key on for good.
            Assert.Equal("SI0043", numbers.GetNextNumber())
            Assert.Equal("0043", numbers.SystemKeyDAO.GetString("SLLASTINV"))
            Assert.Equal("SI0044", numbers.GetNextNumber())
        End Sub

        <Fact>
        Public Sub AnAlphanumericKeyThatHoldsAValueIsNumberedFromAndRemembered()
            Dim numbers As New SalesBatchNumber() With {
                .AdoTemplate = _company.GetObject(Of Spring.Data.Generic.AdoTemplate)("SageAdoTemplate"),
                .SageConfig = _company.GetObject(Of Prilelia.IxleVo.Common.Types.Interfaces.ISageConfiguration)("SageConfig"),
                .SystemKeyDAO = _company.GetObject(Of Prilelia.IxleVo.Common.Types.Interfaces.ISystemKeyDAO)("SystemKeyDAO"),
                .AlphaNumSystemKey = "SLLASTINVA"}
            ' The numeric key is read first so the test can show that numbering from the
            ' alphanumeric key leaves it untouched.
            Dim numeric = numbers.SystemKeyDAO.GetString("SLLASTINV")
            numbers.SystemKeyDAO.UpdateKey("SLLASTINVA", "0A1Z")
            Try
                ' From 0A1Z the next value is 0A20: Z rolls over to 0 and carries into the 1. The
                ' SI prefix then gives SI0A20.
                Assert.Equal("SI0A20", numbers.GetNextNumber())
                Assert.Equal("0A20", numbers.SystemKeyDAO.GetString("SLLASTINVA"))
                Assert.Equal(numeric, numbers.SystemKeyDAO.GetString("SLLASTINV"))
            Finally
                ' The alphanumeric key is blanked afterwards so it no longer holds a value for
                ' later tests.
                numbers.SystemKeyDAO.UpdateKey("SLLASTINVA", "")
            End Try
        End Sub

        ''' <summary>Numbered as the sales invoice batches are (SLLASTINV, SI####, slbataudm).</summary>
        Private Class SalesBatchNumber
            Inherits NextBatchNumber

            Public Sub New()
                MyBase.New(SageModules.SageLedger)
            End Sub

            Protected Overrides ReadOnly Property AuditFileName As String = "slbataudm"
            Protected Overrides ReadOnly Property KeyFormat As String = "0000"
            ''' <summary>
            ''' UseAlphaNumeric is off here, yet the second test expects numbering from
            ''' AlphaNumSystemKey once that key holds a value.
            ''' </summary>
            Protected Overrides ReadOnly Property UseAlphaNumeric As Boolean = False
            Protected Overrides ReadOnly Property Prefix As String = "SI"
            Protected Overrides ReadOnly Property KeyFieldName As String = "batchno"
            Protected Overrides ReadOnly Property SystemKey As String = "SLLASTINV"
        End Class
    End Class
End Namespace
