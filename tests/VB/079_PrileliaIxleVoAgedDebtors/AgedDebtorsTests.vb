Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.AgedCreditorsDebtors
Imports Prilelia.IxleVo.Finance.Types.PL.Creditors
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors
Imports Xunit

Namespace IxleVoAgedDebtors

    ''' <summary>
    ''' The shared collection keeps these tests from running in parallel with the other classes on
    ''' the same company database. The class fixture gives every test here the same AgedCompany.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class AgedDebtorsTests
        Implements IClassFixture(Of AgedCompany)

        Private ReadOnly _company As AgedCompany

        Public Sub New(company As AgedCompany)
            _company = company
        End Sub

        ''' <summary>
        ''' Builds parameters for a single account, with start and end both set to it, ageing by
        ''' invoice date against the given boundary dates. The retrospective date set here is only
        ''' replaced by the test that turns UseRetrospectiveDate on.
        ''' </summary>
        Private Shared Function Range(account As String, ParamArray periodDates As Date()) As AgedDebtorsParameters
            Return New AgedDebtorsParameters With {.StartAccount = account, .EndAccount = account, .PeriodDates = periodDates,
                .UseInvoiceDate = True, .RetrospectiveDate = New Date(2026, 3, 31)}
        End Function

        ''' <summary>
        ''' Resolves the debtors API by its object name and casts the base result to the debtors
        ''' report type. The creditors test resolves a different name and casts to the creditors
        ''' type.
        ''' </summary>
        Private Function Debtors(parameters As AgedDebtorsParameters) As AgedDebtorsBaseDTO
            Return DirectCast(_company.GetObject(Of IAgedDebtorsAPI)("AgedDebtorsAPI").ExtractFromSage(parameters), AgedDebtorsBaseDTO)
        End Function

        <Fact>
        Public Sub OutstandingItemsOfTheRangeAreAgedIntoPeriods()
            ' The boundaries run newest first (31 Mar, 28 Feb, 31 Jan, 31 Dec), so the three items
            ' are expected in Period 1, Period 2 and Older, each with its amount in that period's
            ' own column.
            Dim report = Debtors(Range("C001", New Date(2026, 3, 31), New Date(2026, 2, 28), New Date(2026, 1, 31), New Date(2025, 12, 31)))
            Assert.Equal({"INVA", "INVB", "INVC"}, report.AgedItemList.Select(Function(i) i.ItemNumber.Trim()))
            Dim first = report.AgedItemList(0), second = report.AgedItemList(1), older = report.AgedItemList(2)
            Assert.Equal("Period 1", first.PeriodNumber)
            Assert.Equal(100.0, first.AgedPeriodedAmount1.Value)
            Assert.Null(first.CurrentPeriod)
            Assert.Equal("Period 2", second.PeriodNumber)
            Assert.Equal(60.0, second.AgedPeriodedAmount2.Value)
            Assert.Equal("Q", second.DisputeCode.Trim())
            Assert.Equal("Older", older.PeriodNumber)
            Assert.Equal(30.0, older.LaterOrOlderAmount.Value)
        End Sub

        <Fact>
        Public Sub AnItemOfAMonthWithNoPeriodDateIsCurrent()
            ' Moving every boundary back a month leaves the first item's month with no period
            ' date, so it is reported as Current. Its amount is given as text in N2 format under
            ' the running culture.
            Dim current = Debtors(Range("C001", New Date(2026, 2, 28), New Date(2026, 1, 31), New Date(2025, 12, 31), New Date(2025, 11, 30))).AgedItemList(0)
            Assert.Equal("Current", current.PeriodNumber)
            Assert.Equal(String.Format("{0:N2}", 100.0), current.CurrentPeriod)
        End Sub

        <Fact>
        Public Sub ARetrospectiveDateAddsBackLaterAllocations()
            Dim parameters = Range("C001", New Date(2026, 3, 31), New Date(2026, 2, 28), New Date(2026, 1, 31), New Date(2025, 12, 31))
            parameters.UseRetrospectiveDate = True
            ' With the retrospective date moved to 8 March, INVA's unallocated amount is expected
            ' to be 120, against the 100 aged in Period 1 in the first test.
            parameters.RetrospectiveDate = New Date(2026, 3, 8)
            Assert.Equal(120.0, Debtors(parameters).AgedItemList.First(Function(i) i.ItemNumber.Trim() = "INVA").UnallocatedAmount.Value)
        End Sub

        <Fact>
        Public Sub CreditorsAreAgedByDueDateIntoLaterPeriods()
            ' For creditors the boundary dates ascend, ReverseOrderDate is set and ageing is by
            ' due date (UseInvoiceDate off). The two items are expected in Period 2, holding 50,
            ' and Past.
            Dim parameters = Range("S001", New Date(2026, 4, 30), New Date(2026, 5, 31), New Date(2026, 6, 30), New Date(2026, 7, 31))
            parameters.UseInvoiceDate = False
            parameters.ReverseOrderDate = True
            Dim report = DirectCast(_company.GetObject(Of IAgedDebtorsAPI)("AgedCreditorsAPI").ExtractFromSage(parameters), AgedCreditorsBaseDTO)
            Assert.Equal({"Period 2", "Past"}, report.AgedItemList.Select(Function(i) i.PeriodNumber))
            Assert.Equal(50.0, report.AgedItemList(0).AgedPeriodedAmount2.Value)
        End Sub

        <Fact>
        Public Sub TheRangeIsPickedFromCustomersAndSuppliers()
            Dim browse = _company.GetObject(Of IAgedDebtorsBrowseAPI)("AgedDebtorsBrowseAPI")
            Assert.Contains(browse.GetCustomersData(), Function(c) c.AccountCode = "C001")
            Assert.Contains(browse.GetSuppliersData(), Function(s) s.AccountCode = "S001")
        End Sub
    End Class
End Namespace
