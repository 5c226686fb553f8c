Imports Prilelia.IxleVo.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Xunit

Namespace IxleVoBudgetActuals

    ''' <summary>
    ''' Shares the serial "IxleVo company" collection, so no other class in it touches the database
    ''' at the same time.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class BudgetActualsTests
        Implements IClassFixture(Of BudgetCompany)

        Private ReadOnly _company As BudgetCompany
        Private ReadOnly _api As BudgetActualsAPI

        ''' <summary>
        ''' xUnit makes a new instance per test, and UnlicensedAdjustmentIsRefused turns the licence
        ''' off on the shared fixture. Each test therefore starts licensed again.
        ''' </summary>
        Public Sub New(company As BudgetCompany)
            _company = company
            _company.Licence.Summary.IsLicenced = True
            _api = company.GetObject(Of BudgetActualsAPI)("BudgetActualsAPI")
        End Sub

        ''' <summary>
        ''' Builds one batch holding one journal with one detail line per (code, amount) pair. The
        ''' journal gets SourceId 1 and each line SourceId 2.
        ''' </summary>
        Private Shared Function Adjustment(ParamArray lines As (Code As String, Amount As Double)()) As NLJournalBaseDTO
            Dim batch As New NLJournalBaseDTO()
            Dim item As New NLJournalDTO() With {.Description = "Budget adjustment", .Dated = New Date(2026, 3, 20), .EffectiveDate = New Date(2026, 3, 20), .SourceId = 1}
            For Each line In lines
                item.NLJournalDetailList.Add(New NLJournalDetailDTO() With {.NominalCode = line.Code, .TransactionValue = line.Amount, .SourceId = 2})
            Next
            batch.NLJournalsList.Add(item)
            Return batch
        End Function

        <Fact>
        Public Sub ABalanceIsDrilledDownToItsTransactions()
            ' One nominal code over periods 01 to 03 of a single ledger year.
            Dim range As New TransactionRange With {.StartPostCode = "100-5000", .EndPostCode = "100-5000", .NLYear = "2026", .StartTransPeriod = "01", .EndTransPeriod = "03"}
            Dim transaction = Assert.Single(_api.GetTransactions(New List(Of TransactionRange) From {range}))
            Assert.Equal("00000100", transaction.JournalNumber.Trim())
            ' The single transaction carries the balance's whole value, 250.
            Assert.Equal(250.0, transaction.TransactionValue.Value)
        End Sub

        <Fact>
        Public Sub AnAdjustmentJournalIsSavedAsAnUnpostedJournal()
            ' The two lines, 40 and -40, balance to zero.
            Dim batch = Adjustment(("100-4000", 40), ("200-4000", -40))
            Assert.Empty(_api.Save(batch).ErrorList)
            ' Save sets ItemNo on the journal DTO. It is the key used to read the unposted journal
            ' back.
            Dim saved = _api.GetUnpostedJournals(batch.NLJournalsList(0).ItemNo)
            Assert.Equal({40.0, -40.0}, saved.NLJournalDetailList.Select(Function(d) d.TransactionValue.Value))
        End Sub

        <Fact>
        Public Sub TheDownloadFormLooksUpBudgetsPeriodsAndKeys()
            Dim browse = _company.GetObject(Of IBudgetActualsBrowseAPI)("BudgetActualsBrowseAPI")
            ' The demo company holds one budget. The value is trimmed before comparing.
            Assert.Equal({"BUD1"}, browse.GetBudgets().Select(Function(b) b.Trim()))
            Assert.Equal(12, browse.PeriodList().Count)
            ' The current ledger year is read from the system keys under "NLYEAR".
            Assert.Equal("2026", browse.GetSystemKeys().Single(Function(k) k.Key = "NLYEAR").Value)
            Assert.Contains(browse.GetCostCentres(), Function(c) c.Code.Trim() = "100")
            Assert.NotEmpty(_api.GetPostingMetadata())
        End Sub

        <Fact>
        Public Sub UnlicensedAdjustmentIsRefused()
            _company.Licence.Summary.IsLicenced = False
            Dim batch = Adjustment(("100-4000", 10), ("200-4000", -10))
            Assert.ThrowsAny(Of Exception)(Sub() _api.Save(batch))
            ' A refused save never reaches the point where ItemNo is assigned, so it stays blank.
            Assert.True(String.IsNullOrWhiteSpace(batch.NLJournalsList(0).ItemNo))
        End Sub
    End Class
End Namespace
