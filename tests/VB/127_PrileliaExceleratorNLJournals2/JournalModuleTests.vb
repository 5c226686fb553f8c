Imports Prilelia.IxleVo.Finance.Types.GL
Imports Xunit

Namespace IxleVoNLJournalsModule

    ''' <summary>
    ''' The NL journals module (127) as its factory and object definitions join it in the add-in's
    ''' scope, over its server (085) on the demo company, with the connection the settings name.
    ''' </summary>
    <Collection("IxleVo standard")>
    Public Class JournalModuleTests
        Implements IClassFixture(Of JournalSheet)

        ''' <summary>
        ''' The fixture is shared by every test in the class. Each test therefore builds its own
        ''' module and rewrites the sheet through Journal or Clear, which wipe A2:F5 and the
        ''' recorded messages first.
        ''' </summary>
        Private ReadOnly _sheet As JournalSheet

        Public Sub New(sheet As JournalSheet)
            _sheet = sheet
        End Sub

        ''' <summary>
        ''' Joins each information message and each error as "id: description" into one line. It is
        ''' used as an assertion's failure text, so a failing download shows what the user would
        ''' have seen.
        ''' </summary>
        Private Function Shown() As String
            Return String.Join("; ", _sheet.User.Messages.Concat(_sheet.User.Errors.Select(Function(e) e.MessageId & ": " & e.Description)))
        End Function

        <Fact>
        Public Sub TheSheetsJournalIsPostedAndItsNumberWrittenBack()
            ' licensed:=True replaces the API's licence check with one that always reports a
            ' standard licence.
            Dim excelerator = _sheet.JournalModule(licensed:=True)
            _sheet.Journal("Accrual", New Date(2026, 3, 10), ("100-4000", 100), ("200-4000", -100))

            excelerator.SaveBatch()

            ' Exactly one "Journal <number> is saved" message is expected, and its second word is
            ' the number.
            Dim saved = Assert.Single(_sheet.User.Messages, Function(m) m.StartsWith("Journal ") AndAlso m.EndsWith(" is saved"))
            Dim number = saved.Split(" "c)(1)
            ' Comparing as integers lets a zero-padded number in the message match the value
            ' written back to F2, the first ItemNo cell.
            Assert.Equal(CInt(number), CInt(_sheet.Cell("F2")))
            Dim journal = excelerator.NLJournalsAPI.GetUnpostedJournals(number)
            ' Codes are trimmed because the stored nominal code may carry padding.
            Assert.Equal({"100-4000", "200-4000"}, journal.NLJournalDetailList.Select(Function(d) d.NominalCode.Trim()))
        End Sub

        <Fact>
        Public Sub ASavedJournalSavedAgainIsAmendedInPlace()
            Dim excelerator = _sheet.JournalModule(licensed:=True)
            _sheet.Journal("Accrual", New Date(2026, 3, 10), ("100-4000", 70), ("200-4000", -70))
            excelerator.SaveBatch()
            ' The number written back to F2 by the first save is what makes the second save amend
            ' rather than create.
            Dim number = CStr(_sheet.Cell("F2"))

            ' Both amounts change together, so the journal still balances at zero.
            _sheet.Sheet.Range("E2").Value = 80 : _sheet.Sheet.Range("E3").Value = -80
            ' Clearing first leaves only the second save's messages for the assertion.
            _sheet.User.Messages.Clear()
            excelerator.SaveBatch()

            ' JournalNumberUsed is the warning raised for the reused number. ShownToUser continues
            ' the first time a warning id appears, so the save goes on and reports the same
            ' number.
            Assert.Equal({"JournalNumberUsed", $"Journal {number} is saved"}, _sheet.User.Messages)
            Assert.Equal(number, CStr(_sheet.Cell("F2")))
            Dim journal = excelerator.NLJournalsAPI.GetUnpostedJournals(number)
            ' Reading back 80 and -80 under the same number shows the existing journal was
            ' amended.
            Assert.Equal({80.0, -80.0}, journal.NLJournalDetailList.Select(Function(d) d.TransactionValue.Value))
        End Sub

        <Fact>
        Public Sub AnUnknownAccountComesBackOnItsRowAndNothingIsSaved()
            Dim excelerator = _sheet.JournalModule(licensed:=True)
            _sheet.Journal("Accrual", New Date(2026, 3, 10), ("100-4000", 100), ("100-9999", -100))

            excelerator.ValidateBatch()
            Dim failure = Assert.Single(_sheet.User.Errors)
            Assert.Equal("GLCodeNotFound", failure.MessageId)
            Assert.Equal(2, CInt(failure.SourceId)) ' the second line of the range

            _sheet.User.Errors.Clear()
            ' A save after failed validation writes no number to F2 and raises errors again.
            excelerator.SaveBatch()
            Assert.Null(_sheet.Cell("F2"))
            Assert.NotEmpty(_sheet.User.Errors)
        End Sub

        <Fact>
        Public Sub ALineWithoutANominalCodeComesBackOnItsRow()
            Dim excelerator = _sheet.JournalModule(licensed:=True)
            _sheet.Journal("Accrual", New Date(2026, 3, 10), ("100-4000", 100), ("", -100))

            excelerator.ValidateBatch()

            Assert.Contains(_sheet.User.Errors, Function(e) e.MessageId = "MissingAllCodes")
            ' A blank code can raise several errors, and Distinct checks that they all point at
            ' one line.
            Assert.Equal({2}, _sheet.User.Errors.Select(Function(e) CInt(e.SourceId)).Distinct()) ' the second line of the range
        End Sub

        <Fact>
        Public Sub AnUnlicensedSaveStopsAtTheLicence()
            ' Without licensed:=True the API keeps the licence check its definitions give it.
            Dim excelerator = _sheet.JournalModule()
            _sheet.Journal("Accrual", New Date(2026, 3, 10), ("100-4000", 50), ("200-4000", -50))

            Dim refused = Assert.Throws(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(Sub() excelerator.SaveBatch())

            Assert.StartsWith("Product not licenced", refused.Message)
            ' F2 staying empty shows the refusal came before anything was written back.
            Assert.Null(_sheet.Cell("F2"))
        End Sub

        ''' <summary>The look-ups' API has an advice of its own, so calling it first leaves the download's licence check in force.</summary>
        <Fact>
        Public Sub AnUnlicensedDownloadAfterALookUpStopsAtTheLicence()
            Dim excelerator = _sheet.JournalModule()
            _sheet.Factory.GetObject(Of Prilelia.IxleVo.Finance.Types.GL.INLJournalsBrowseAPI)("NLJournalsBrowseAPIProxy").GetVATCodes()

            Assert.Throws(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(Sub() excelerator.DownloadPostedJournal("00000100", False, True))
        End Sub

        <Fact>
        Public Sub APostedJournalIsDownloadedWithItsSignsReversed()
            Dim excelerator = _sheet.JournalModule(licensed:=True)
            ' The sheet is emptied so the download fills the lines from row 2.
            _sheet.Clear()
            excelerator.ValidateRanges() ' as DownloadPostedJournals does before it asks for the journal

            excelerator.DownloadPostedJournal("00000100", False, True)

            Assert.Equal("100-5000", CStr(_sheet.Cell("D2")).Trim())
            Assert.Equal("100-4000", CStr(_sheet.Cell("D3")).Trim())
            ' The first line comes back negative, and Shown supplies the user's messages if it
            ' does not.
            Assert.True(CDbl(_sheet.Cell("E2")) < 0, Shown())
        End Sub
    End Class
End Namespace
