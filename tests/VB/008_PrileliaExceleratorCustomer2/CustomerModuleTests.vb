Imports Xunit

Namespace IxleVoMasterModules

    ''' <summary>The customer factory as the module definition names it, with its objects in reach.</summary>
    Public Class CustomersFactory
        Inherits Prilelia.Excelerator.Customer2.ExceleratorFactory
        ''' <summary>
        ''' Looks the object up by name in the inherited ApplicationContext and casts it with
        ''' DirectCast, so T must be the object's own type or one of its bases, or the cast throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    Public Class CustomerSheet
        Inherits MasterSheet
        Public Sub New()
            ' Each pair ties a DTO field to the sheet column that holds it: A account code, B
            ' name, C currency and D language. The tests below fill and read exactly these
            ' columns.
            MyBase.New(("CustomerDTO.AccountCode", "A"), ("CustomerDTO.Name", "B"), ("CustomerDTO.CurrencyCode", "C"), ("CustomerDTO.Language", "D"))
        End Sub

        ''' <summary>
        ''' A new factory is made on every call. With licensed left False, the API keeps the licence
        ''' check the factory gave it, and AnUnlicensedSaveStopsAtTheLicence depends on that check
        ''' throwing.
        ''' </summary>
        Public Function Customers(Optional licensed As Boolean = False) As Prilelia.Excelerator.Customer2.Excelerator
            Dim factory As New CustomersFactory()
            Dim excelerator = Create(factory)
            ' The check is swapped after Create, so it is the API object behind the module just
            ' made that now answers to LicensedCheck.
            If licensed Then factory.GetObject(Of Prilelia.IxleVo.Customer2.CustomerAPI)("CustomerAPI").LicenceCheck = New LicensedCheck()
            Return CType(excelerator, Prilelia.Excelerator.Customer2.Excelerator)
        End Function
    End Class

    ''' <summary>The customer module (008) as its factory and objects join it, over 118 on the demo company.</summary>
    <Collection("IxleVo standard")>
    Public Class CustomerModuleTests
        Implements IClassFixture(Of CustomerSheet)

        Private ReadOnly _sheet As CustomerSheet

        ''' <summary>
        ''' xUnit builds a new instance of the test class for every test but shares the one
        ''' CustomerSheet fixture, so calling Clear here gives each test an empty sheet.
        ''' </summary>
        Public Sub New(sheet As CustomerSheet)
            _sheet = sheet
            _sheet.Clear()
        End Sub

        <Fact>
        Public Sub DownloadedCustomersAreWrittenToTheirRows()
            ' The download list is a WPF window: the ranges are checked as before it opens, then the
            ' accounts it would return are downloaded.
            Dim excelerator = _sheet.Customers(licensed:=True)
            ' An empty result means every named range from CustomerSheet's column mapping is
            ' accepted.
            Assert.Empty(excelerator.ValidateRanges())
            ' C001 is written to row 2 and C002 to row 3, so C3 holds the second account's
            ' currency.
            excelerator.DownloadCodes(New List(Of String) From {"C001", "C002"})
            Assert.Equal({"C001", "Anchor Trading", "EUR"}, {CStr(_sheet.Cell("A2")).Trim(), CStr(_sheet.Cell("B2")).Trim(), CStr(_sheet.Cell("C3")).Trim()})
        End Sub

        <Fact>
        Public Sub TheSheetsCustomersAreSaved()
            _sheet.Row(2, "C010", "Echo Foods", "GBP", "EN")
            _sheet.Row(3, "C011", "Foxtrot Farms", "EUR")
            _sheet.Customers(licensed:=True).SaveBatch()
            ' The sheet's user is passed as the failure message, so a failed save also shows what
            ' the user state held.
            Assert.True("Echo Foods".Equals(_sheet.Scalar("select name from slcustm where customer = 'C010'")), _sheet.User.ToString())
            Assert.Equal("EUR", _sheet.Scalar("select currency from slcustm where customer = 'C011'"))
        End Sub

        <Fact>
        Public Sub AnUnknownLanguageFailsItsRow()
            _sheet.Row(2, "C012", "Golf Goods", "GBP", "EN")
            _sheet.Row(3, "C013", "Hotel Supplies", "GBP", "XX")
            ' Only validation runs here, so nothing is written to the database, not even the valid
            ' row.
            _sheet.Customers(licensed:=True).ValidateBatch()
            ' SourceId counts data rows from 1, so sheet row 3, holding the unknown language XX,
            ' is source 2.
            Assert.Contains(_sheet.User.Errors, Function(e) e.SourceId = 2 AndAlso e.MessageId.StartsWith("LanguageValidator"))
            ' Row 2 (source 1) may carry warnings but no other kind of message.
            Assert.DoesNotContain(_sheet.User.Errors, Function(e) e.SourceId = 1 AndAlso Not TypeOf e Is Prilelia.DTO.Base.WarningMessageDTO)
            ' ValidateBatch does not save, so even the valid customer C012 is still absent from
            ' the table.
            Assert.Null(_sheet.Scalar("select name from slcustm where customer = 'C012'"))
        End Sub

        <Fact>
        Public Sub TheECVatRegistrationBrowseListsTheCompanysStates()
            ' What the browse's window (WPF) would list, through the module's browse API.
            Dim source = CType(_sheet.Customers().ExcelMetaDataSource, Prilelia.Excelerator.Customer2.CustomerExcelMetaDataSource)
            ' Calls the same browse API that the WPF window would use. Each state code is trimmed
            ' before the comparison.
            Assert.Contains("FR", source.ECVatRegistrationBrowse.FinanceBrowseAPI.GetECVatRegistration().Select(Function(s) s.ECState.Trim()))
        End Sub

        <Fact>
        Public Sub AnUnlicensedSaveStopsAtTheLicence()
            _sheet.Row(2, "C014", "India Imports", "GBP")
            ' With no licensed:=True, the API keeps its own licence check, which throws during
            ' SaveBatch.
            Assert.Throws(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(Sub() _sheet.Customers().SaveBatch())
            ' The refused save leaves no row behind for C014.
            Assert.Null(_sheet.Scalar("select name from slcustm where customer = 'C014'"))
        End Sub
    End Class
End Namespace
