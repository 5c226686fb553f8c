Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.PLInvoice2
Imports Xunit

Namespace IxleVoPLInvoices

    ''' <summary>
    ''' All classes in the "IxleVo company" collection run one after another rather than in
    ''' parallel, because they share the demo company's database. IClassFixture builds one
    ''' InvoiceCompany for this class, and every test in it reuses that company.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class InvoiceTests
        Implements IClassFixture(Of InvoiceCompany)

        Private ReadOnly _company As InvoiceCompany
        Private ReadOnly _api As PLInvoiceAPI

        ''' <summary>
        ''' xUnit creates a new instance for each test, so the licence flag is set back to True
        ''' before every test. UnlicensedSaveIsRefused switches it off and leaves it off.
        ''' </summary>
        Public Sub New(company As InvoiceCompany)
            _company = company
            _company.Licence.Summary.IsLicenced = True
            _api = company.GetObject(Of PLInvoiceAPI)("PLInvoiceAPI")
        End Sub

        ''' <summary>A batch of one invoice of the sheet: the invoice on row 1, its lines from row 2.</summary>
        Private Shared Function Batch(supplier As String, item As String, dated As Date, ParamArray lines As (Code As String, Amount As Double, VAT As String)()) As PLInvoiceBaseDTO
            Dim base As New PLInvoiceBaseDTO()
            Dim invoices As New PLInvoiceBatchDTO()
            base.BatchList.Add(invoices)
            ' Batch never adds the invoice or its lines to a list itself. The later reads through
            ' PLInvoiceList(0) and DetailList(0) depend on CreateItem and CreateDetail attaching
            ' each new object to its parent.
            Dim invoice = DirectCast(invoices.CreateItem(), PLInvoiceDTO)
            invoice.Account = supplier
            invoice.ItemNo = item
            invoice.Dated = dated
            invoice.EffectiveDate = dated
            invoice.SourceId = 1
            ' SourceIds mirror sheet rows so that messages can be traced back: the invoice is row
            ' 1 and its lines count on from 2. For example, two lines get 2 and 3.
            Dim row = 2
            For Each line In lines
                Dim detail = DirectCast(invoice.CreateDetail(), PLInvoiceDetailDTO)
                detail.NominalCode = line.Code
                detail.TransactionValue = line.Amount
                detail.VATCode = line.VAT
                detail.GoodsVATIndicator = "G"
                detail.SourceId = row
                row += 1
            Next
            Return base
        End Function

        <Fact>
        Public Sub InvoiceBatchIsSavedAndDownloadedForEditing()
            Dim base = Batch("S001", "INV100", New Date(2026, 3, 12), ("100-6000", 80, "1"), ("100-6000", 20, "2"))
            ' The test expects Save to write the new batch number into base itself, and the next
            ' lines read it from there.
            Dim saved = _api.Save(base)
            Assert.Empty(saved.ErrorList)
            Dim number = base.BatchList(0).BatchNo
            Assert.Matches("^PI\d{4}$", number)
            ' The number is always PI plus four digits, so string order matches numeric order
            ' (PI0008 > PI0007). The new batch must therefore come after PI0007, which the demo
            ' data already holds as a posted batch.
            Assert.True(number > "PI0007", number)

            Dim back = DirectCast(_api.GetDataforDownload(number), PLInvoiceBatchDTO)
            Dim invoice = Assert.Single(back.PLInvoiceList)
            Assert.Equal("INV100", invoice.ItemNo.Trim())
            ' The comparison is by position, so the lines must come back in the order they were
            ' entered.
            Assert.Equal({80.0, 20.0}, invoice.Details.Select(Function(d) d.TransactionValue.Value))
        End Sub

        <Fact>
        Public Sub SavedInvoicesAreLookedUpBySupplierAndItem()
            Assert.Empty(_api.Save(Batch("S001", "INV500", New Date(2026, 3, 12), ("100-6000", 10, "1"))).ErrorList)
            Dim browse = _company.GetObject(Of IPLInvoiceBrowseAPI)("PLInvoiceBrowseAPI")
            Assert.Contains("S001 INV500", browse.GetSupplierInvoices().Select(Function(i) i.TrimEnd()))
        End Sub

        <Fact>
        Public Sub VATIsCalculatedWithoutSaving()
            Dim base = Batch("S001", "INV200", New Date(2026, 3, 12), ("100-6000", 80.35, "3"))
            ' With DontSave set, the test expects Save to fill in the line's VAT yet leave the
            ' batch without a number.
            base.DontSave = True
            Assert.Empty(_api.Save(base).ErrorList)
            Dim line = base.BatchList(0).PLInvoiceList(0).DetailList(0)
            ' The third argument rounds both values to two decimals before comparing, so any
            ' computed VAT that rounds to 4.02 passes.
            Assert.Equal(4.02, line.VATAmount.Value, 2)
            Assert.True(String.IsNullOrWhiteSpace(base.BatchList(0).BatchNo))
        End Sub

        <Fact>
        Public Sub BadInvoicesComeBackPerRowAndAnExistingBatchIsAWarning()
            Dim unknownSupplier = Batch("S999", "INV300", New Date(2026, 3, 12), ("100-6000", 10, "1"))
            ' Assert.Single makes the unknown supplier the only problem, and it is pinned to row
            ' 1, the invoice row, rather than to a line.
            Dim failure = Assert.Single(_api.Validate(unknownSupplier))
            Assert.Equal("AccountValidator.SupplierNotFound", failure.MessageId)
            Assert.Equal(1, failure.SourceId)

            Dim outsideCalendar = Batch("S001", "INV301", New Date(2027, 7, 1), ("100-6000", 10, "1"))
            Assert.NotEmpty(_api.Validate(outsideCalendar))
            ' Given by a period the calendar lacks, the invoice is reported, not thrown on.
            Dim unknownPeriod = Batch("S001", "INV305", New Date(2026, 3, 12), ("100-6000", 10, "1"))
            With unknownPeriod.BatchList(0).PLInvoiceList(0)
                ' With EffectiveDate cleared, the invoice's posting date rests only on period 1 of
                ' year 2031.
                .EffectiveDate = Nothing : .TransPeriod = "1" : .TransYear = "2031"
            End With
            Assert.Contains(_api.Validate(unknownPeriod), Function(e) e.MessageId = "ValidDatesPeriodNotFound" AndAlso e.SourceId = 1)

            Dim posted = Batch("S001", "INV302", New Date(2026, 3, 12), ("100-6000", 10, "1"))
            posted.BatchList(0).BatchNo = "PI0007"
            Assert.Contains(_api.Validate(posted), Function(e) e.MessageId = "PLBatchExist.BatchPosted")

            Dim first = Batch("S001", "INV303", New Date(2026, 3, 12), ("100-6000", 10, "1"))
            Assert.Empty(_api.Save(first).ErrorList)
            Dim again = Batch("S001", "INV304", New Date(2026, 3, 12), ("100-6000", 10, "1"))
            again.BatchList(0).BatchNo = first.BatchList(0).BatchNo
            ' Reusing the number of a saved, unposted batch gives exactly one message, and it must
            ' be a warning type. The download below shows the first batch still holds INV303, not
            ' INV304.
            Dim warning = Assert.IsType(Of Prilelia.DTO.Base.WarningMessageDTO)(Assert.Single(_api.Save(again).ErrorList))
            Assert.Equal("BatchExists", warning.MessageId)
            Dim kept = DirectCast(_api.GetDataforDownload(first.BatchList(0).BatchNo), PLInvoiceBatchDTO)
            Assert.Equal("INV303", Assert.Single(kept.PLInvoiceList).ItemNo.Trim())
        End Sub

        <Fact>
        Public Sub ADownloadedBatchValidatesAsAnAmendmentAndItsLinesAreChecked()
            Dim first = Batch("S001", "INV600", New Date(2026, 3, 12), ("100-6000", 10, "1"))
            Assert.Empty(_api.Save(first).ErrorList)
            ' The sheet as downloaded: the saved batch's number and its own invoice, unchanged.
            Dim sheet = Batch("S001", "INV600", New Date(2026, 3, 12), ("100-6000", 10, "1"))
            sheet.BatchList(0).BatchNo = first.BatchList(0).BatchNo
            ' Validating the unchanged sheet under its own batch number yields only the
            ' BatchExists warning.
            Dim warning = Assert.IsType(Of Prilelia.DTO.Base.WarningMessageDTO)(Assert.Single(_api.Validate(sheet)))
            Assert.Equal("BatchExists", warning.MessageId)

            sheet.BatchList(0).PLInvoiceList(0).DetailList(0).NominalCode = "100-9999"
            Dim errors = _api.Validate(sheet)
            ' In Batch's numbering, row 2 is the invoice's first line, so the bad nominal code is
            ' reported on the line.
            Assert.Contains(errors, Function(e) e.MessageId = "GLCodeNotFound" AndAlso e.SourceId = 2)
            ' INV600 already sits in that batch, yet the sheet is checked as an amendment, so the
            ' duplicate-item check for appending must not fire.
            Assert.DoesNotContain(errors, Function(e) e.MessageId = "ItemExistsOnAppendToBatch")
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Summary.IsLicenced = False
            Dim base = Batch("S001", "INV400", New Date(2026, 3, 12), ("100-6000", 10, "1"))
            ' ThrowsAny accepts any exception type; the batch number left empty on the next line
            ' shows nothing was given a number.
            Assert.ThrowsAny(Of Exception)(Sub() _api.Save(base))
            Assert.True(String.IsNullOrWhiteSpace(base.BatchList(0).BatchNo))
        End Sub

        <Fact>
        Public Sub OnlyTheDownloadWithAllocateSharesTheVATOntoTheGoodsLines()
            Dim base = Batch("S001", "INV610", New Date(2026, 3, 12), ("100-6000", 80.35, "3"))
            Assert.Empty(_api.Save(base).ErrorList)
            Dim number = base.BatchList(0).BatchNo
            ' The plain download returns the line as stored. Only GetDataforDownloadWithAllocate
            ' spreads the invoice's VAT onto its goods lines, giving the same 4.02 on 80.35 that
            ' the unsaved calculation produced.
            Dim asStored = DirectCast(_api.GetDataforDownload(number), PLInvoiceBatchDTO)
            Assert.Equal(0.0, asStored.PLInvoiceList(0).Details(0).VatAmount.Value) ' the line's stored VAT amount
            Dim allocated = DirectCast(_api.GetDataforDownloadWithAllocate(number), PLInvoiceBatchDTO)
            Assert.Equal(4.02, allocated.PLInvoiceList(0).Details(0).VatAmount.Value, 2)
        End Sub
    End Class
End Namespace
