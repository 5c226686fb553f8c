Imports Xunit

Namespace IxleVoPOReceiptsClient

    Public Class POReceiptsClientTests
        Implements IClassFixture(Of POReceiptSheet)

        Private ReadOnly _sheet As POReceiptSheet

        Public Sub New(sheet As POReceiptSheet)
            _sheet = sheet
            ' xUnit runs this constructor before every test, and the fixture is shared across
            ' them. Clearing the recorded events here means each test sees only its own.
            _sheet.Dialogs.Shown.Clear()
        End Sub

        <Fact>
        Public Sub APONumberTypedWithFastEntryFillsItsSupplierAndATypedLineNumberFillsTheLine()
            ' Fast entry has the module fill cells as they are typed: a PO number fills the
            ' supplier, and a line number fills that line.
            _sheet.Receipts.StartFastEntry()
            Try
                _sheet.Type("B2", "PO0001")
                ' Values read back carry trailing padding, hence TrimEnd.
                Assert.Equal("S001", CStr(_sheet.Cell("B1")).TrimEnd())

                _sheet.Type("A5", 1)
                Assert.Equal("WIDGET", CStr(_sheet.Cell("C5")).TrimEnd())
                Assert.Equal(6.0, CDbl(_sheet.Cell("E5")))
                Assert.Empty(_sheet.Dialogs.Shown.OfType(Of Prilelia.Excelerator.Types.Events.AppExceptionEvent)())
            Finally
                ' Stopping in Finally keeps fast entry from staying on for the other tests that
                ' share this sheet.
                _sheet.Receipts.StopFastEntry()
            End Try
        End Sub

        <Fact>
        Public Sub AnUnknownSupplierComesBackAsAValidationFailure()
            ' With fast entry off, the typed cells are only read when ValidateBatch runs. The
            ' supplier S999 typed here is reported as an invalid supplier.
            _sheet.Type("B1", "S999")
            _sheet.Type("B2", "PO0001")
            _sheet.Type("A5", 1)
            _sheet.Type("D5", 2)

            _sheet.Receipts.ValidateBatch()

            ' Validation failures reach the user as a single alert event that carries all of its
            ' results.
            Dim results = Assert.Single(_sheet.Dialogs.Shown.OfType(Of Prilelia.Excelerator.Types.Events.ValidationResultsAlertEvent)())
            Assert.Single(results.validationResults, Function(e) e.MessageId = "poreceiptsInvalidSupplier")
        End Sub

    End Class

    Public Class POReceiptsLicenceTests
        Implements IClassFixture(Of ProgramLicenceSheet)

        Private ReadOnly _sheet As ProgramLicenceSheet

        Public Sub New(sheet As ProgramLicenceSheet)
            _sheet = sheet
        End Sub

        <Fact>
        Public Sub ValidationStopsAtTheLicenceCheck()
            _sheet.Type("B1", "S001")
            _sheet.Type("B2", "PO0001")
            _sheet.Type("A5", 1)
            _sheet.Type("D5", 2)

            ' This fixture keeps the program's own licence check, so ValidateBatch throws.
            ' ThrowsAny accepts any exception type and checks only its message.
            Dim refused = Assert.ThrowsAny(Of Exception)(Sub() _sheet.Receipts.ValidateBatch())

            Assert.StartsWith("Product not licenced", refused.Message)
        End Sub
    End Class
End Namespace
