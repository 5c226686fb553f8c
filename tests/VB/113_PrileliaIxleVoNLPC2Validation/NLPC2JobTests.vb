Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Xunit
Imports Tests.IxleVoModules

Namespace IxleVoNLPC2

    Public Class NominalCodesCompany
        Inherits ModuleCompany

        Public Sub New()
            ' The company is built from the object definitions at this resource path.
            MyBase.New("assembly://Prilelia.IxleVo.NLPC2.Validation/Prilelia.IxleVo.NLPC2.Validation/NLPC2Objects.xml")
        End Sub
    End Class

    <Collection("IxleVo company")>
    Public Class NLPC2JobTests
        Implements IClassFixture(Of NominalCodesCompany)

        Private ReadOnly _company As NominalCodesCompany

        Public Sub New(company As NominalCodesCompany)
            _company = company
            ' Each test starts licensed, since UnlicensedSaveIsRefused switches the licence off on
            ' the shared fixture.
            _company.Licence.Licensed(True)
        End Sub

        Private Function Api(Of T)(name As String) As T
            Return _company.GetObject(Of T)(name)
        End Function

        <Fact>
        Public Sub AccountCodesAreSavedAndDownloaded()
            Dim batch As New AccountCodeBaseDTO()
            ' Children is cast to AccountCodeList to add the row.
            DirectCast(batch.Children, AccountCodeList).Add(New AccountCodeDTO() With {.Code = "7000", .Description = "Wages", .AccountType = "P", .SourceId = 1})
            Dim accounts = Api(Of IAccountCodeAPI)("AccountCodeAPI")
            Assert.Empty(accounts.Save(batch).ErrorList)
            ' Assert.Single returns the one row, whose description is then compared.
            Assert.Equal("Wages", Assert.Single(accounts.GetData(New List(Of String) From {"7000"})).Description)
            Assert.Contains("7000", Api(Of IAccountCodeBrowseAPI)("AccountCodeBrowseAPI").GetDataForDownload().Select(Function(a) a.Code))
        End Sub

        <Fact>
        Public Sub CostCentresAreSavedAndDownloaded()
            Dim batch As New CostCentreBaseDTO()
            DirectCast(batch.Children, CostCentreList).Add(New CostCentreDTO() With {.Code = "300", .Description = "Warehouse", .SourceId = 1})
            Dim centres = Api(Of ICostCentreAPI)("CostCentreAPI")
            Assert.Empty(centres.Save(batch).ErrorList)
            Assert.Equal("Warehouse", Assert.Single(centres.GetData(New List(Of String) From {"300"})).Description)
            Assert.Contains("300", Api(Of ICostCentreBrowseAPI)("CostCentreBrowseAPI").GetDataForDownload().Select(Function(c) c.Code))
        End Sub

        <Fact>
        Public Sub ACostCentresCurrencyChangesOnlyWhileNothingIsPostedToIt()
            ' Head office (100) has postings, the branch (200) none; "already exists" is answered.
            Dim batch As New CostCentreBaseDTO() With {.IgnoreAllWarnings = True}
            ' IgnoreAllWarnings answers the "already exists" warnings for both existing cost
            ' centres.
            DirectCast(batch.Children, CostCentreList).Add(New CostCentreDTO() With {.Code = "100", .Description = "Head office", .CurrencyCode = "EUR", .SourceId = 1})
            DirectCast(batch.Children, CostCentreList).Add(New CostCentreDTO() With {.Code = "200", .Description = "Branch", .CurrencyCode = "EUR", .SourceId = 2})
            Dim errors = Api(Of ICostCentreAPI)("CostCentreAPI").Validate(batch)
            ' Exactly one currency-change error is expected, on SourceId 1, head office with
            ' postings; the branch without postings passes.
            Assert.Equal({1}, errors.Where(Function(e) e.MessageId = "CostCentreCurrencyValidator.CannotChangeCurrencyTrans").Select(Function(e) e.SourceId))
        End Sub

        <Fact>
        Public Sub PostingCodeIsSplitIntoItsCostCentreAndAccountAndMadeFromThem()
            Dim batch As New PostingCodeBaseDTO()
            DirectCast(batch.Children, PostingCodeList).Add(New PostingCodeDTO() With {.Code = "200-2200", .SourceId = 1})
            Dim postingCodes = Api(Of IPostingCodeAPI)("PostingCodeAPI")
            Assert.Empty(postingCodes.Save(batch).ErrorList)
            Assert.Single(postingCodes.GetData(New List(Of String) From {"200-2200"}))
            ' The DAO shows how the code was stored: "200-2200" is split at the hyphen into cost
            ' centre "200" and account "2200".
            Dim saved = _company.GetObject(Of Prilelia.IxleVo.Finance.Common.Data.GL.INominalCodeDAO)("NominalCodeDAO").GetData("200-2200")
            Assert.Equal("200", saved.CostCentre)
            Assert.Equal("2200", saved.AccountCode)
        End Sub

        <Fact>
        Public Sub EachFailingCodeIsReportedAgainstItsRow()
            Dim batch As New PostingCodeBaseDTO()
            ' The error sits on the row's SourceId 7 because "900" is not a valid cost centre.
            DirectCast(batch.Children, PostingCodeList).Add(New PostingCodeDTO() With {.Code = "900-4000", .SourceId = 7})
            Dim errors = Api(Of IPostingCodeAPI)("PostingCodeAPI").Validate(batch)
            Assert.Contains(errors, Function(e) e.SourceId = 7 AndAlso e.MessageId = "CreatePCUsingCostCentresValidator.InvalidCostCentre")

            Dim accounts As New AccountCodeBaseDTO()
            ' An empty code is reported as blank on its row, SourceId 9.
            DirectCast(accounts.Children, AccountCodeList).Add(New AccountCodeDTO() With {.Code = "", .SourceId = 9})
            Assert.Contains(Api(Of IAccountCodeAPI)("AccountCodeAPI").Validate(accounts), Function(e) e.SourceId = 9 AndAlso e.MessageId = "AccountCodeValidator.BlankAccountCode")
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Licensed(False)
            Dim batch As New CostCentreBaseDTO()
            DirectCast(batch.Children, CostCentreList).Add(New CostCentreDTO() With {.Code = "400", .Description = "Depot"})
            Assert.Contains("not licenced", Assert.ThrowsAny(Of Exception)(Sub() Api(Of ICostCentreAPI)("CostCentreAPI").Save(batch)).Message)
            ' The licence is restored before the read, so the check below only shows whether "400"
            ' was written.
            _company.Licence.Licensed(True)
            Assert.Empty(Api(Of ICostCentreAPI)("CostCentreAPI").GetData(New List(Of String) From {"400"}))
        End Sub
    End Class
End Namespace
