Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Xunit
Imports Tests.IxleVoModules

Namespace IxleVoCustomer

    ''' <summary>
    ''' The customer module on the demo company.
    ''' </summary>
    Public Class CustomerCompany
        Inherits ModuleCompany

        ''' <summary>
        ''' The base is given the assembly resource with the customer module's object definitions,
        ''' from which GetObject resolves CustomerAPI, CustomerDAO and CustomerBrowseAPI.
        ''' </summary>
        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.Customer2.Validation/Prilelia.IxleVo.Customer2.Validation/CustomerObjects.xml")
        End Sub
    End Class

    ''' <summary>
    ''' Sharing the "IxleVo company" collection with the other classes that use the database makes
    ''' xUnit run them one after another, never in parallel.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class CustomerJobTests
        Implements IClassFixture(Of CustomerCompany)

        ''' <summary>
        ''' One fixture instance is shared by every test in the class, so rows saved by one test can
        ''' still be there in another.
        ''' </summary>
        Private ReadOnly _company As CustomerCompany
        Private ReadOnly _api As ICustomerAPI

        ''' <summary>
        ''' xUnit builds a new instance for each test; switching the licence back on here undoes
        ''' UnlicensedSaveIsRefused even when that test fails before restoring it.
        ''' </summary>
        Public Sub New(company As CustomerCompany)
            _company = company
            _company.Licence.Licensed(True)
            _api = company.GetObject(Of ICustomerAPI)("CustomerAPI")
        End Sub

        ''' <summary>
        ''' Wraps the DTOs, in the order given, as the children of one batch; the cast assumes
        ''' Children is a CustomerList and throws otherwise.
        ''' </summary>
        Private Shared Function Batch(ParamArray customers As CustomerDTO()) As CustomerBaseDTO
            Dim result As New CustomerBaseDTO()
            For Each item In customers
                DirectCast(result.Children, CustomerList).Add(item)
            Next
            Return result
        End Function

        <Fact>
        Public Sub DownloadedCustomersComeWithTheirStoredDetails()
            ' Assert.Single fails unless exactly one customer comes back and returns that one.
            Dim found = Assert.Single(_api.GetCustomers(New List(Of String) From {"C002"}))
            Assert.Equal("Beacon Supplies", found.Name)
            Assert.Equal("EUR", found.CurrencyCode)
        End Sub

        <Fact>
        Public Sub NewAndAmendedCustomersAreWrittenAndReadBack()
            ' C003 is a new account and C001 an existing one being amended; the distinct SourceIds
            ' let an error be traced to its row.
            Dim customers = Batch(New CustomerDTO() With {.AccountCode = "C003", .Name = "Cobalt Retail", .CurrencyCode = "GBP", .Language = "EN", .SourceId = 1},
                                  New CustomerDTO() With {.AccountCode = "C001", .Name = "Anchor Trading Ltd", .SourceId = 2})
            ' Warnings are ignored so that only errors can stop the save.
            customers.IgnoreAllWarnings = True
            Dim saved = _api.Save(customers)
            ' Each error is shown as "SourceId MessageId", so a failure names the row and the
            ' validator.
            Assert.Empty(saved.ErrorList.Select(Function(e) e.SourceId & " " & e.MessageId))
            Dim found = Assert.Single(_api.GetCustomers(New List(Of String) From {"C003"}))
            Assert.Equal("Cobalt Retail", found.Name)
            Assert.Equal("EN", found.Language)
            Assert.Equal("Anchor Trading Ltd", _api.GetCustomers(New List(Of String) From {"C001"}).Single().Name)
        End Sub

        <Fact>
        Public Sub EachFailingCustomerIsReportedAgainstItsRow()
            ' C002 has transactions posted, so its currency can't change.
            Dim errors = _api.Validate(Batch(
                New CustomerDTO() With {.AccountCode = "C004", .Name = " ", .SourceId = 4},
                New CustomerDTO() With {.AccountCode = "C005", .Name = "Delta", .Language = "XX", .SourceId = 5},
                New CustomerDTO() With {.AccountCode = "C002", .Name = "Beacon Supplies", .CurrencyCode = "GBP", .SourceId = 6}))
            ' Each error carries the SourceId of the DTO it was raised for: 4, 5 and 6 here.
            Assert.Contains(errors, Function(e) e.SourceId = 4 AndAlso e.MessageId = "BlankAccountNameBaseValidator.NameMissing")
            Assert.Contains(errors, Function(e) e.SourceId = 5 AndAlso e.MessageId.StartsWith("LanguageValidator"))
            Assert.Contains(errors, Function(e) e.SourceId = 6 AndAlso e.MessageId = "CurrencyValidatorException.TransactionsPosted")
            ' Validate writes nothing, so C002 keeps its stored currency.
            Assert.Equal("EUR", _api.GetCustomers(New List(Of String) From {"C002"}).Single().CurrencyCode)
        End Sub

        <Fact>
        Public Sub DeletedCustomerIsGone()
            ' The account is created through the API, then deleted through the DAO directly,
            ' outside the API.
            Assert.Empty(_api.Save(Batch(New CustomerDTO() With {.AccountCode = "C007", .Name = "Golf Retail", .CurrencyCode = "GBP", .Language = "EN", .SourceId = 1})).ErrorList)
            _company.GetObject(Of Prilelia.IxleVo.Finance.Common.Data.SL.ICustomerDAO)("CustomerDAO").Delete("C007")
            Assert.Empty(_api.GetCustomers(New List(Of String) From {"C007"}))
        End Sub

        <Fact>
        Public Sub CustomerSheetLooksUpPriceListsAndCustomers()
            Dim browse = _company.GetObject(Of Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi)("CustomerBrowseAPI")
            Assert.Equal({"P1"}, browse.GetPriceLists().Select(Function(p) p.PriceList))
            ' Only the first two codes are compared, so accounts added by other tests do not
            ' change the result.
            Assert.Equal({"C001", "C002"}, browse.GetCustomers().Select(Function(c) c.AccountCode).Take(2))
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            ' Licensed(True) is restored before the read below, so the read itself is not refused
            ' and later tests start licensed.
            _company.Licence.Licensed(False)
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() _api.Save(Batch(New CustomerDTO() With {.AccountCode = "C006", .Name = "Echo"})))
            Assert.Contains("not licenced", ex.Message)
            _company.Licence.Licensed(True)
            ' The refused save wrote nothing.
            Assert.Empty(_api.GetCustomers(New List(Of String) From {"C006"}))
        End Sub
    End Class
End Namespace
