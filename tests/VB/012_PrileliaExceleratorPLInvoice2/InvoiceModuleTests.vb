Imports Prilelia.IxleVo.Finance.Types.PL
Imports Xunit

Namespace IxleVoPLInvoicesModule

    ''' <summary>
    ''' The PL invoices module (012) as its factory and object definitions join it in the add-in's
    ''' scope, over its server (086) on the demo company, with the connection the settings name.
    ''' </summary>
    <Collection("IxleVo standard")>
    Public Class InvoiceModuleTests
        Implements IClassFixture(Of InvoiceSheet)

        ''' <summary>
        ''' xUnit builds this fixture once and shares it across every test in the class, so the
        ''' sheet and the recorded messages carry over from test to test; each test starts with
        ''' Invoice, which clears both first.
        ''' </summary>
        Private ReadOnly _sheet As InvoiceSheet

        Public Sub New(sheet As InvoiceSheet)
            _sheet = sheet
        End Sub

        ''' <summary>
        ''' Joins each information message and each error (as "MessageId: Description") with "; ".
        ''' Assertions pass this as their failure text, so a failing check shows everything the
        ''' module reported.
        ''' </summary>
        Private Function Shown() As String
            Return String.Join("; ", _sheet.User.Messages.Concat(_sheet.User.Errors.Select(Function(e) e.MessageId & ": " & e.Description)))
        End Function

        <Fact>
        Public Sub TheSheetsBatchIsSavedAndItsNumberWrittenBack()
            ' licensed:=True replaces the server API's licence check with LicensedCheck, which
            ' reports a standard licence for any product.
            Dim excelerator = _sheet.InvoiceModule(licensed:=True)
            _sheet.Invoice("S001", "INV500", New Date(2026, 3, 12), ("100-6000", 80, "1"), ("100-6000", 20, "2"))

            ' SaveBatch reports the new batch number only through an information message and by
            ' writing it to the batch number range, whose first cell is A2.
            excelerator.SaveBatch()

            ' The message has the form "Batch <number> is saved", so its second space-separated
            ' word is the number; for example "Batch 42 is saved" gives "42".
            Dim saved = Assert.Single(_sheet.User.Messages, Function(m) m.StartsWith("Batch ") AndAlso m.EndsWith(" is saved"))
            Dim number = saved.Split(" "c)(1)
            Assert.Equal(number, CStr(_sheet.Cell("A2")))
            ' Reads the saved batch back through the server API, so the test checks what was
            ' stored and not just what the sheet shows.
            Dim batch = DirectCast(_sheet.API.GetDataforDownload(number), PLInvoiceBatchDTO)
            Assert.Equal("INV500", Assert.Single(batch.PLInvoiceList).ItemNo.Trim())
        End Sub

        <Fact>
        Public Sub AnUnknownSupplierComesBackOnItsRowAndNothingIsSaved()
            Dim excelerator = _sheet.InvoiceModule(licensed:=True)
            _sheet.Invoice("S999", "INV501", New Date(2026, 3, 12), ("100-6000", 10, "1"))

            excelerator.ValidateBatch()
            Dim failure = Assert.Single(_sheet.User.Errors)
            Assert.Equal("AccountValidator.SupplierNotFound", failure.MessageId)
            ' The failure's SourceId counts invoices in the range from 1, so the only invoice here
            ' gives 1.
            Assert.Equal(1, CInt(failure.SourceId)) ' the invoice on the first row of the range

            ' Clearing the validation errors first means the NotEmpty check below can only pass on
            ' errors raised by the save itself.
            _sheet.User.Errors.Clear()
            excelerator.SaveBatch()
            Assert.Null(_sheet.Cell("A2"))
            Assert.NotEmpty(_sheet.User.Errors)
        End Sub

        <Fact>
        Public Sub AnUnlicensedSaveStopsAtTheLicence()
            ' Without licensed the API keeps its own licence check, and the save throws before any
            ' batch number is written back.
            Dim excelerator = _sheet.InvoiceModule()
            _sheet.Invoice("S001", "INV502", New Date(2026, 3, 12), ("100-6000", 10, "1"))

            Dim refused = Assert.Throws(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(Sub() excelerator.SaveBatch())

            Assert.StartsWith("Product not licenced", refused.Message)
            Assert.Null(_sheet.Cell("A2"))
        End Sub

        <Fact>
        Public Sub VATIsCalculatedOntoTheSheetWithoutSaving()
            Dim excelerator = _sheet.InvoiceModule(licensed:=True)
            _sheet.Invoice("S001", "INV503", New Date(2026, 3, 12), ("100-6000", 80.35, "3"))

            excelerator.CalculateVAT()

            ' The line of 80.35 on VAT code "3" should put 4.02 in H2; a tolerance of half a penny
            ' absorbs floating-point rounding.
            Assert.True(Math.Abs(CDbl(_sheet.Cell("H2")) - 4.02) < 0.005, Shown())
            ' A2 stays empty, which shows that calculating VAT did not save a batch.
            Assert.Null(_sheet.Cell("A2"))
        End Sub

        <Fact>
        Public Sub AFailedVATCalculationShowsItsErrorsAndLeavesTheSheet()
            Dim excelerator = _sheet.InvoiceModule(licensed:=True)
            _sheet.Invoice("S999", "INV505", New Date(2026, 3, 12), ("100-6000", 80.35, "3"))

            excelerator.CalculateVAT()

            Assert.Contains(_sheet.User.Errors, Function(e) e.MessageId = "AccountValidator.SupplierNotFound")
            ' Once the supplier fails validation, no VAT amount is written to the sheet.
            Assert.Null(_sheet.Cell("H2"))
        End Sub

        <Fact>
        Public Sub ASavedBatchIsDownloadedForEditing()
            Dim excelerator = _sheet.InvoiceModule(licensed:=True)
            _sheet.Invoice("S001", "INV504", New Date(2026, 3, 12), ("100-6000", 30, "1"), ("100-6000", 12, "1"))
            excelerator.SaveBatch()
            ' Takes the number from the write-back cell rather than from the message, so this test
            ' also depends on the write-back.
            Dim number = CStr(_sheet.Cell("A2"))
            Assert.False(String.IsNullOrWhiteSpace(number), Shown())
            ' Clear empties A2:H5 and both lists, so whatever appears after the download was
            ' written by it.
            _sheet.Clear()
            excelerator.ValidateRanges() ' as DownloadInformation does before it offers the batches

            excelerator.DownloadSelectedBatch(number)

            Assert.Equal(number, CStr(_sheet.Cell("A2")).Trim())
            Assert.Equal("INV504", CStr(_sheet.Cell("C2")).Trim())
            ' The two lines come back on rows 2 and 3 of column F, in the order they were saved.
            Assert.Equal({30.0, 12.0}, {CDbl(_sheet.Cell("F2")), CDbl(_sheet.Cell("F3"))})
        End Sub
    End Class
End Namespace
