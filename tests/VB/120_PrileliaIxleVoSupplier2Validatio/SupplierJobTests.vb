Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Xunit

Namespace IxleVoSupplier

    ''' <summary>
    ''' Shares the database collection with the other classes, so xUnit runs them one after another.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class SupplierJobTests
        Implements IClassFixture(Of SupplierCompany)

        Private ReadOnly _company As SupplierCompany
        Private ReadOnly _api As ISupplierAPI

        ''' <summary>
        ''' The fixture is shared by all tests in the class; switching the licence on for each new
        ''' instance undoes UnlicensedSaveIsRefused even if it failed before restoring it.
        ''' </summary>
        Public Sub New(company As SupplierCompany)
            _company = company
            _company.Licence.Licensed(True)
            _api = company.GetObject(Of ISupplierAPI)("SupplierAPI")
        End Sub

        ''' <summary>
        ''' Places the suppliers, in the order given, as the batch's children; the cast assumes
        ''' Children is a SupplierList.
        ''' </summary>
        Private Shared Function Batch(ParamArray suppliers As SupplierDTO()) As SupplierBaseDTO
            Dim result As New SupplierBaseDTO()
            For Each supplier In suppliers
                DirectCast(result.Children, SupplierList).Add(supplier)
            Next
            Return result
        End Function

        <Fact>
        Public Sub DownloadedSuppliersComeWithTheirStoredDetails()
            Dim supplier = Assert.Single(_api.GetSuppliers(New List(Of String) From {"S001"}))
            Assert.Equal("Crane Components", supplier.Name)
            Assert.Equal("GBP", supplier.CurrencyCode)
            ' An unknown code gives an empty result, not an error.
            Assert.Empty(_api.GetSuppliers(New List(Of String) From {"S999"}))
        End Sub

        <Fact>
        Public Sub SavedSupplierIsWrittenAndReadBack()
            ' A new supplier with currency and VAT type, whose save must report no errors at all.
            Dim saved = _api.Save(Batch(New SupplierDTO() With {.AccountCode = "S002", .Name = "Delta Metals", .CurrencyCode = "EUR", .VATType = "EU", .SourceId = 1}))
            Assert.Empty(saved.ErrorList)
            Dim supplier = Assert.Single(_api.GetSuppliers(New List(Of String) From {"S002"}))
            Assert.Equal("Delta Metals", supplier.Name)
            Assert.Equal("EU", supplier.VATType)
        End Sub

        <Fact>
        Public Sub EachFailingSupplierIsReportedAgainstItsRow()
            ' Four rows, each failing one validator: blank name (4), unknown VAT type (5), no
            ' account code (6) and unknown VAT register (7).
            Dim errors = _api.Validate(Batch(
                New SupplierDTO() With {.AccountCode = "S003", .Name = "", .SourceId = 4},
                New SupplierDTO() With {.AccountCode = "S004", .Name = "Echo Ltd", .VATType = "XX", .SourceId = 5},
                New SupplierDTO() With {.AccountCode = "", .Name = "No code", .SourceId = 6},
                New SupplierDTO() With {.AccountCode = "S007", .Name = "Hotel", .VATRegister = "ZZZ", .SourceId = 7}))
            ' Errors are matched to rows by SourceId; the message ids are compared exactly as the
            ' validators give them, separators included.
            Assert.Contains(errors, Function(e) e.SourceId = 4 AndAlso e.MessageId = "BlankAccountNameBaseValidator.NameMissing")
            Assert.Contains(errors, Function(e) e.SourceId = 5 AndAlso e.MessageId.StartsWith("VatTypeValidator"))
            Assert.Contains(errors, Function(e) e.SourceId = 6 AndAlso e.MessageId = "SupplierCodeValidatorException.SupplierCodeMissing")
            Assert.Contains(errors, Function(e) e.SourceId = 7 AndAlso e.MessageId = "VATRegistersValidatorException:InvalidVATRegister")
            ' Validate writes nothing, not even S004, whose name alone would be valid.
            Assert.Empty(_api.GetSuppliers(New List(Of String) From {"S003", "S004"}))
        End Sub

        <Fact>
        Public Sub DeletedSupplierIsGone()
            Assert.Empty(_api.Save(Batch(New SupplierDTO() With {.AccountCode = "S006", .Name = "Golf Tools", .CurrencyCode = "GBP", .VATType = "DOM", .SourceId = 1})).ErrorList)
            ' The supplier is deleted through the DAO directly, bypassing the API that saved it.
            _company.GetObject(Of Prilelia.IxleVo.Finance.Common.Data.PL.ISupplierDAO)("PLSupplierDAO").Delete("S006")
            Assert.Empty(_api.GetSuppliers(New List(Of String) From {"S006"}))
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            ' Licensed(True) is restored after the refused save so the read below, and the tests
            ' after it, are not refused.
            _company.Licence.Licensed(False)
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() _api.Save(Batch(New SupplierDTO() With {.AccountCode = "S005", .Name = "Foxtrot"})))
            Assert.Contains("not licenced", ex.Message)
            _company.Licence.Licensed(True)
            ' The refused save wrote nothing.
            Assert.Empty(_api.GetSuppliers(New List(Of String) From {"S005"}))
        End Sub

        <Fact>
        Public Sub ALongNoteIsSplitIntoLinesWithItsApostrophesAsTyped()
            Dim text = "The depot closes at noon on Fridays, so deliveries must arrive before eleven o'clock."
            Dim supplier As New SupplierDTO() With {.AccountCode = "S008", .Name = "India Ltd", .SingleNoteText = text, .SourceId = 1}
            ' Validate also splits SingleNoteText into note lines on the same DTO.
            Assert.Empty(_api.Validate(Batch(supplier)))
            Assert.Equal(2, supplier.Notes.Count)
            ' Rejoining the two lines with one space gives back the exact text, so the split fell
            ' on a space and the apostrophe in "o'clock" came through as typed.
            Assert.Equal(text, String.Join(" ", supplier.Notes.Select(Function(n) n.NoteText)))
        End Sub
    End Class
End Namespace
