Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.NLJournals2
Imports Xunit

Namespace IxleVoNLJournals

    <Collection("IxleVo company")>
    Public Class JournalTests
        Implements IClassFixture(Of JournalCompany)

        Private ReadOnly _company As JournalCompany
        Private ReadOnly _api As NLJournalsAPI

        Public Sub New(company As JournalCompany)
            _company = company
            ' Runs before every test, so the licence cleared by the unlicensed test is on again
            ' for the rest.
            _company.Licence.Summary.IsLicenced = True
            _api = company.GetObject(Of NLJournalsAPI)("NLJournalsAPI")
        End Sub

        ''' <summary>One journal of the sheet's rows: the journal on row 1, its lines from row 2.</summary>
        Private Shared Function Journal(dated As Date, ParamArray lines As (Code As String, Amount As Double)()) As NLJournalBaseDTO
            Dim batch As New NLJournalBaseDTO()
            Dim item As New NLJournalDTO() With {.Description = "Accrual", .Dated = dated, .EffectiveDate = dated, .SourceId = 1}
            ' Each line's SourceId counts up from here in the order given. With two lines, the
            ' second reports 3, as the unknown-code test expects.
            Dim row = 2
            For Each line In lines
                item.NLJournalDetailList.Add(New NLJournalDetailDTO() With {.NominalCode = line.Code, .TransactionValue = line.Amount, .SourceId = row})
                row += 1
            Next
            batch.NLJournalsList.Add(item)
            Return batch
        End Function

        <Fact>
        Public Sub BalancedJournalIsSavedAndDownloadedAsUnposted()
            Dim batch = Journal(New Date(2026, 3, 10), ("100-4000", 100), ("200-4000", -100))
            ' Save writes the new journal number back onto ItemNo. That number then keys both the
            ' unposted list and the download.
            Assert.Empty(_api.Save(batch).ErrorList)
            Dim number = batch.NLJournalsList(0).ItemNo
            Assert.Equal("00000121", number)

            Assert.Contains(_api.GetUnpostedJournalsNo(), Function(j) j.Reference.Trim() = number AndAlso j.Description.Trim() = "Accrual")
            Dim back = _api.GetUnpostedJournals(number)
            Assert.Equal({"100-4000", "200-4000"}, back.NLJournalDetailList.Select(Function(d) d.NominalCode.Trim()))
            Assert.Equal({100.0, -100.0}, back.NLJournalDetailList.Select(Function(d) d.TransactionValue.Value))

            ' Lines given by their local value alone keep it as their amount.
            Dim byLocal = Journal(New Date(2026, 3, 10), ("100-4000", 100), ("200-4000", -100))
            For Each line In byLocal.NLJournalsList(0).NLJournalDetailList
                ' TransactionValue is cleared after being copied to LocalValue, so validation must
                ' fill it back in place from the local value.
                line.LocalValue = line.TransactionValue : line.TransactionValue = Nothing
            Next
            Assert.Empty(_api.Validate(byLocal))
            Assert.Equal({100.0, -100.0}, byLocal.NLJournalsList(0).NLJournalDetailList.Select(Function(d) d.TransactionValue.GetValueOrDefault()))
        End Sub

        <Fact>
        Public Sub PostedJournalsAreListedAndDownloaded()
            Dim posted = Assert.Single(_api.GetPostedJournalsNo(), Function(j) j.Reference.Trim() = "00000100")
            Assert.Equal("Rent accrual", posted.Description.Trim())
            Dim journal = _api.GetPostedJournal("00000100", False)
            ' Journal 00000100 comes from the demo data, and its lines come back in stored order
            ' with the 100-5000 line first.
            Assert.Equal({"100-5000", "100-4000"}, journal.NLJournalDetailList.Select(Function(d) d.NominalCode.Trim()))

            ' A journal posted in euros keeps its base (local) amounts apart from its currency amounts.
            _company.Execute("INSERT INTO nltranm (journal_number, journal_desc, trans_period, nlyear, transaction_group, seq, posting_code, journal_amount, currency_amount, currency_code, exchange_rate, journal_date, transaction_date, post_date, origin, vat_code, source1, source2) VALUES " &
                "('00000101', 'Euro accrual', '02', '2026', 'TG0002', '000001', '100-5000', 100, 117, 'EUR', 1.17, '2026-02-28', '2026-02-28', '2026-02-28', 'NL', '', '', ''), " &
                "('00000101', 'Euro accrual', '02', '2026', 'TG0002', '000002', '100-4000', -100, -117, 'EUR', 1.17, '2026-02-28', '2026-02-28', '2026-02-28', 'NL', '', '', '')")
            ' The two rows inserted directly into the posted transactions table hold base amounts
            ' of ±100 and euro amounts of ±117 at rate 1.17. The download must map the first to
            ' LocalValue and the second to TransactionValue.
            Dim euro = _api.GetPostedJournal("00000101", False)
            Assert.Equal({100.0, -100.0}, euro.NLJournalDetailList.Select(Function(d) d.LocalValue.Value))
            Assert.Equal({117.0, -117.0}, euro.NLJournalDetailList.Select(Function(d) d.TransactionValue.Value))
        End Sub

        <Fact>
        Public Sub BadLinesAndPeriodsComeBackPerRowAndNothingIsSaved()
            Dim unknownCode = Journal(New Date(2026, 3, 10), ("100-4000", 100), ("100-9999", -100))
            Dim errors = _api.Validate(unknownCode)
            Dim failure = Assert.Single(errors)
            Assert.Equal("GLCodeNotFound", failure.MessageId)
            ' The unknown code is on the second line, so the single message points at row 3.
            Assert.Equal(3, failure.SourceId)
            Dim unknownVat = Journal(New Date(2026, 3, 10), ("100-4000", 100), ("200-4000", -100))
            unknownVat.NLJournalsList(0).NLJournalDetailList(0).VATCode = "ZZ"
            ' The VAT code error is on the first line, row 2.
            Assert.Equal(2, Assert.Single(_api.Validate(unknownVat), Function(e) e.MessageId = "VatCodeNotFound").SourceId)

            Dim lettersForPeriod = Journal(New Date(2026, 3, 10), ("100-4000", 100), ("200-4000", -100))
            lettersForPeriod.NLJournalsList(0).TransPeriod = "AB"
            ' A period made of letters is reported against the journal itself, row 1.
            Assert.Contains(_api.Validate(lettersForPeriod), Function(e) e.MessageId = "InvalidPeriod" AndAlso e.SourceId = 1)

            Dim outsideCalendar = Journal(New Date(2027, 6, 1), ("100-4000", 100), ("200-4000", -100))
            Assert.NotEmpty(_api.Save(outsideCalendar).ErrorList)
            ' Save returns errors for a date in June 2027 and leaves ItemNo blank, so no number
            ' was used.
            Assert.True(String.IsNullOrWhiteSpace(outsideCalendar.NLJournalsList(0).ItemNo))

            Dim unbalanced = Journal(New Date(2026, 3, 10), ("100-4000", 100), ("200-4000", -90))
            ' +100 against -90 leaves 10 unbalanced. Save returns only a warning, yet the number
            ' after the first test's 00000121 must not appear among the unposted journals.
            Dim warning = Assert.IsType(Of WarningMessageDTO)(Assert.Single(_api.Save(unbalanced).ErrorList))
            Assert.Equal("JournalDoesNotBalanceOutsideTolerance", warning.MessageId)
            Assert.DoesNotContain(_api.GetUnpostedJournalsNo(), Function(j) j.Reference.Trim() = "00000122")
        End Sub

        <Fact>
        Public Sub AStandardJournalMayCarryAYearIndicatorButAReversingOneMayNot()
            Dim standard = Journal(New Date(2026, 3, 10), ("100-4000", 60), ("200-4000", -60))
            With standard.NLJournalsList(0) : .ActionIndicator = "STD" : .ItemNo = "555" : .YearIndicator = "N" : End With
            Dim errors = _api.Validate(standard)
            ' A standard journal with an item number and year indicator N must validate cleanly.
            ' The message ids are joined into the failure text to show what was reported.
            Assert.True(errors.Count = 0, String.Join(", ", errors.Select(Function(e) e.MessageId)))

            Dim reversing = Journal(New Date(2026, 3, 10), ("100-4000", 60), ("200-4000", -60))
            With reversing.NLJournalsList(0) : .ActionIndicator = "REV" : .YearIndicator = "N" : End With
            ' The same year indicator on a reversing (REV) journal must be rejected.
            Assert.Contains(_api.Validate(reversing), Function(e) e.MessageId = "YearBlankForRevRec")
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Summary.IsLicenced = False
            Dim batch = Journal(New Date(2026, 3, 10), ("100-4000", 50), ("200-4000", -50))
            Assert.ThrowsAny(Of Exception)(Sub() _api.Save(batch))
            ' The refused save must leave ItemNo blank. The constructor turns the licence back on
            ' for the next test.
            Assert.True(String.IsNullOrWhiteSpace(batch.NLJournalsList(0).ItemNo))
        End Sub
    End Class
End Namespace
