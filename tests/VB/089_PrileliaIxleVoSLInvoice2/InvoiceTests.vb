Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.SLInvoice2
Imports Xunit

Namespace IxleVoSLInvoices

    ''' <summary>
    ''' Shares the "IxleVo company" collection so these tests run serially against the database;
    ''' IClassFixture gives this class one InvoiceCompany for all its tests.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class InvoiceTests
        Implements IClassFixture(Of InvoiceCompany)

        Private ReadOnly _company As InvoiceCompany
        Private ReadOnly _api As SLInvoiceAPI

        Public Sub New(company As InvoiceCompany)
            _company = company
            ' The licence flag is set back to True before every test, since xUnit creates a new
            ' instance per test and UnlicensedSaveIsRefused turns it off.
            _company.Licence.Summary.IsLicenced = True
            _api = company.GetObject(Of SLInvoiceAPI)("SLInvoiceAPI")
        End Sub

        ''' <summary>A batch of one invoice of the sheet: the invoice on row 1, its lines from row 2.</summary>
        Private Shared Function Batch(customer As String, item As String, dated As Date, ParamArray lines As (Code As String, Amount As Double, VAT As String)()) As SLInvoiceBaseDTO
            Dim base As New SLInvoiceBaseDTO()
            Dim invoices As New SLInvoiceBatchDTO()
            base.BatchList.Add(invoices)
            ' Batch adds neither the invoice nor its lines to a list; the later reads of
            ' SLInvoiceList(0) and DetailList(0) depend on CreateItem and CreateDetail attaching
            ' them.
            Dim invoice = DirectCast(invoices.CreateItem(), SLInvoiceDTO)
            invoice.Account = customer
            invoice.ItemNo = item
            invoice.Dated = dated
            invoice.EffectiveDate = dated
            invoice.SourceId = 1
            ' SourceIds follow sheet rows: the invoice is row 1 and its lines are 2, 3 and so on,
            ' so messages map back to rows.
            Dim row = 2
            For Each line In lines
                Dim detail = DirectCast(invoice.CreateDetail(), SLInvoiceDetailDTO)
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
            Dim base = Batch("C001", "INV100", New Date(2026, 3, 12), ("100-4000", 80, "1"), ("100-4000", 20, "2"))
            Assert.Empty(_api.Save(base).ErrorList)
            Dim number = base.BatchList(0).BatchNo
            Assert.Matches("^SI\d{4}$", number)
            ' The number is always SI plus four digits, so string order matches numeric order; the
            ' new batch must sort after SI0042.
            Assert.True(number > "SI0042", number)

            Dim back = DirectCast(_api.GetDataforDownload(number), SLInvoiceBatchDTO)
            Dim invoice = Assert.Single(back.SLInvoiceList)
            Assert.Equal("INV100", invoice.ItemNo.Trim())
            Assert.Equal({80.0, 20.0}, invoice.Details.Select(Function(d) d.TransactionValue.Value))
        End Sub

        <Fact>
        Public Sub DownloadedInvoiceKeepsTheUserWhoEnteredIt()
            Dim base = Batch("C001", "INV110", New Date(2026, 3, 12), ("100-4000", 50, "1"))
            ' A user name set on the invoice before saving must survive the round trip; it is
            ' compared trimmed.
            base.BatchList(0).SLInvoiceList(0).UserName = "CLERK1"
            Assert.Empty(_api.Save(base).ErrorList)
            Dim back = DirectCast(_api.GetDataforDownload(base.BatchList(0).BatchNo), SLInvoiceBatchDTO)
            Assert.Equal("CLERK1", Assert.Single(back.SLInvoiceList).UserName.Trim())
        End Sub

        <Fact>
        Public Sub VATIsCalculatedWithoutSaving()
            Dim base = Batch("C001", "INV200", New Date(2026, 3, 12), ("100-4000", 80.35, "3"))
            ' With DontSave set, Save is expected to compute the line's VAT but give the batch no
            ' number.
            base.DontSave = True
            Assert.Empty(_api.Save(base).ErrorList)
            Dim line = base.BatchList(0).SLInvoiceList(0).DetailList(0)
            Assert.Equal(4.02, line.VATAmount.Value, 2)
            Assert.True(String.IsNullOrWhiteSpace(base.BatchList(0).BatchNo))
        End Sub

        <Fact>
        Public Sub BadInvoicesComeBackPerRowAndAnExistingBatchIsAWarning()
            Dim unknownCustomer = Batch("C999", "INV300", New Date(2026, 3, 12), ("100-4000", 10, "1"))
            ' The unknown customer must be the only message, and it is placed on row 1, the
            ' invoice.
            Dim failure = Assert.Single(_api.Validate(unknownCustomer))
            Assert.Equal("ValidCustomerInvalidCustomer", failure.MessageId)
            Assert.Equal(1, failure.SourceId)

            Dim outsideCalendar = Batch("C001", "INV301", New Date(2027, 7, 1), ("100-4000", 10, "1"))
            Assert.NotEmpty(_api.Validate(outsideCalendar))

            Dim posted = Batch("C001", "INV302", New Date(2026, 3, 12), ("100-4000", 10, "1"))
            ' SI0041 is taken as a batch already posted in the demo data, so validating into it
            ' must report BatchPosted.
            posted.BatchList(0).BatchNo = "SI0041"
            Assert.Contains(_api.Validate(posted), Function(e) e.MessageId = "SLBatchAuditCheckException.BatchPosted")

            Dim first = Batch("C001", "INV303", New Date(2026, 3, 12), ("100-4000", 10, "1"))
            Assert.Empty(_api.Save(first).ErrorList)
            Dim again = Batch("C001", "INV304", New Date(2026, 3, 12), ("100-4000", 10, "1"))
            again.BatchList(0).BatchNo = first.BatchList(0).BatchNo
            ' Saving under the number of an unposted batch returns exactly one message of the
            ' warning type. The download below shows the first batch unchanged.
            Dim warning = Assert.IsType(Of Prilelia.DTO.Base.WarningMessageDTO)(Assert.Single(_api.Save(again).ErrorList))
            Assert.Equal("BatchExists", warning.MessageId)
            Dim kept = DirectCast(_api.GetDataforDownload(first.BatchList(0).BatchNo), SLInvoiceBatchDTO)
            Assert.Equal("INV303", Assert.Single(kept.SLInvoiceList).ItemNo.Trim())
        End Sub

        <Fact>
        Public Sub AnUnpostedBatchIsOverwrittenWhenTheUserChoosesTo()
            Dim first = Batch("C001", "INV500", New Date(2026, 3, 12), ("100-4000", 10, "1"))
            Assert.Empty(_api.Save(first).ErrorList)
            Dim again = Batch("C001", "INV501", New Date(2026, 3, 12), ("100-4000", 10, "1"))
            again.BatchList(0).BatchNo = first.BatchList(0).BatchNo
            Dim warning = Assert.IsType(Of Prilelia.DTO.Base.WarningMessageDTO)(Assert.Single(_api.Save(again).ErrorList))
            ' Single throws unless exactly one option has the id "Overwrite". Choosing it and
            ' listing the warning in IgnoreWarnings lets the next Save replace the unposted batch.
            warning.SelectedOption = warning.OptionList.Single(Function(o) o.Id = "Overwrite")
            again.IgnoreWarnings.Add(warning)
            ' The first save's warning is removed from the batch before it is resubmitted, so the
            ' second result is judged on its own.
            again.ErrorList.Clear()
            Assert.Empty(_api.Save(again).ErrorList)
            Dim kept = DirectCast(_api.GetDataforDownload(first.BatchList(0).BatchNo), SLInvoiceBatchDTO)
            ' After the overwrite, the batch holds INV501 in place of INV500.
            Assert.Equal("INV501", Assert.Single(kept.SLInvoiceList).ItemNo.Trim())
        End Sub

        <Fact>
        Public Sub AnInvoiceWhoseControlAccountHasNoRowTakesTheLedgersDefault()
            ' Control accounts are kept by account type (method 3), and cecontm has no row for any.
            _company.Execute("insert into sysdirm (system_key, key_value) values ('SLCONTMETH', '3')")
            ' Try/Finally removes the setting even when an assertion fails, so later tests never
            ' see method 3.
            Try
                Dim base = Batch("C001", "INV700", New Date(2026, 3, 12), ("100-4000", 10, "1"))
                Assert.Empty(_api.Save(base).ErrorList)
                ' With no control-account row for the customer's type, the invoice is expected to
                ' take 100-1100.
                Assert.Equal("100-1100", base.BatchList(0).SLInvoiceList(0).Control)
            Finally
                _company.Execute("delete from sysdirm where system_key = 'SLCONTMETH'")
                ' The configuration is cached, so the cache is cleared after the row is deleted;
                ' otherwise later tests would still read method 3.
                _company.GetObject(Of Prilelia.IxleVo.Common.Types.Interfaces.ISageConfiguration)("SageConfig").ClearCache()
            End Try
        End Sub

        <Fact>
        Public Sub AVATCodeWhoseNominalIsSuspendedIsReportedOnTheInvoice()
            ' VAT code 4 posts its VAT to 100-5000, which is suspended.
            _company.Execute("insert into cevatm (vat_code, description, percentage, input_output, control_acct) values ('4', 'Standard, old account', 20, 'O', '100-5000')")
            Try
                Dim base = Batch("C001", "INV800", New Date(2026, 3, 12), ("100-4000", 10, "4"))
                base.BatchList(0).SLInvoiceList(0).DetailList(0).GoodsVATIndicator = Nothing
                ' Save returns exactly one message, placed on row 1, the invoice, not on row 2,
                ' the line that names VAT code 4, and the batch gets no number.
                Dim failure = Assert.Single(_api.Save(base).ErrorList)
                Assert.Equal("PostingCodeSuspended", failure.MessageId)
                Assert.Equal(1, failure.SourceId)
                Assert.True(String.IsNullOrWhiteSpace(base.BatchList(0).BatchNo))
            Finally
                ' VAT code 4 is deleted whether or not the assertions pass, so other tests never
                ' meet it.
                _company.Execute("delete from cevatm where vat_code = '4'")
            End Try
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            ' Only the constructor of the next test switches the licence back on.
            _company.Licence.Summary.IsLicenced = False
            Dim base = Batch("C001", "INV400", New Date(2026, 3, 12), ("100-4000", 10, "1"))
            Assert.ThrowsAny(Of Exception)(Sub() _api.Save(base))
            Assert.True(String.IsNullOrWhiteSpace(base.BatchList(0).BatchNo))
        End Sub
    End Class
End Namespace
