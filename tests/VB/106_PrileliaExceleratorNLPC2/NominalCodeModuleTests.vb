Imports Xunit

Namespace IxleVoMasterModules

    ''' <summary>A nominal code module's factory, with its objects in reach.</summary>
    Public Class AccountCodesFactory
        Inherits Prilelia.Excelerator.NLPC2.AccountCodesExceleratorFactory
        ''' <summary>
        ''' Looks an object up by name in the factory's application context. DirectCast throws if
        ''' the object is not of type T.
        ''' </summary>
        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    ''' <summary>
    ''' Same object lookup as AccountCodesFactory, for the cost centre module.
    ''' </summary>
    Public Class CostCentresFactory
        Inherits Prilelia.Excelerator.NLPC2.CostCentresExceleratorFactory
        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    ''' <summary>
    ''' Same object lookup as AccountCodesFactory, for the posting code module.
    ''' </summary>
    Public Class PostingCodesFactory
        Inherits Prilelia.Excelerator.NLPC2.PostingCodesExceleratorFactory
        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    ''' <summary>
    ''' One sheet with the ranges of the three modules: account codes in A to C, cost centres in
    ''' D and E, posting codes in F to I.
    ''' </summary>
    Public Class NominalCodesSheet
        Inherits MasterSheet
        Public Sub New()
            ' Nine (property, column) pairs, each giving the column of one range on the shared
            ' sheet.
            MyBase.New(("AccountCodeDTO.Code", "A"), ("AccountCodeDTO.Description", "B"), ("AccountCodeDTO.AccountType", "C"),
                       ("CostCentreDTO.Code", "D"), ("CostCentreDTO.Description", "E"),
                       ("PostingCodeDTO.Code", "F"), ("PostingCodeDTO.AccountCode", "G"), ("PostingCodeDTO.CostCentre", "H"), ("PostingCodeDTO.Description", "I"))
        End Sub

        Public Function AccountCodes(Optional licensed As Boolean = False) As Prilelia.Excelerator.NLPC2.AccountCodeExcelerator
            Dim factory As New AccountCodesFactory()
            ' The module must be created before GetObject, because the API is fetched from the
            ' context that Create builds.
            Dim excelerator = Create(factory)
            ' Replaces the API's licence check after creation. With the default licensed False the
            ' check is left as created, which the unlicensed test relies on.
            If licensed Then factory.GetObject(Of Prilelia.IxleVo.NLPC2.AccountCode.AccountCodeAPI)("AccountCodeAPI").LicenceCheck = New LicensedCheck()
            Return CType(excelerator, Prilelia.Excelerator.NLPC2.AccountCodeExcelerator)
        End Function

        Public Function CostCentres(Optional licensed As Boolean = False) As Prilelia.Excelerator.NLPC2.CostCentreExcelerator
            Dim factory As New CostCentresFactory()
            Dim excelerator = Create(factory)
            If licensed Then factory.GetObject(Of Prilelia.IxleVo.NLPC2.CostCentre.CostCentreAPI)("CostCentreAPI").LicenceCheck = New LicensedCheck()
            Return CType(excelerator, Prilelia.Excelerator.NLPC2.CostCentreExcelerator)
        End Function

        Public Function PostingCodes(Optional licensed As Boolean = False) As Prilelia.Excelerator.NLPC2.PostingCodeExcelerator
            Dim factory As New PostingCodesFactory()
            Dim excelerator = Create(factory)
            If licensed Then factory.GetObject(Of Prilelia.IxleVo.NLPC2.PostingCode.PostingCodeAPI)("PostingCodeAPI").LicenceCheck = New LicensedCheck()
            Return CType(excelerator, Prilelia.Excelerator.NLPC2.PostingCodeExcelerator)
        End Function
    End Class

    ''' <summary>The account code, cost centre and posting code modules (106) over 113 on the demo company.</summary>
    <Collection("IxleVo standard")>
    Public Class NominalCodeModuleTests
        Implements IClassFixture(Of NominalCodesSheet)

        ''' <summary>
        ''' The sheet fixture is shared by every test in the class.
        ''' </summary>
        Private ReadOnly _sheet As NominalCodesSheet

        Public Sub New(sheet As NominalCodesSheet)
            _sheet = sheet
            ' xUnit makes a new test class instance for each test, so each test starts from an
            ' empty sheet.
            _sheet.Clear()
        End Sub

        <Fact>
        Public Sub DownloadedAccountCodesAreWrittenToTheirRows()
            ' The download list is a WPF window: the ranges are checked as before it opens, then the
            ' codes it would return are downloaded.
            Dim excelerator = _sheet.AccountCodes(licensed:=True)
            ' An empty result means every range the module needs was found on the sheet.
            Assert.Empty(excelerator.ValidateRanges())
            ' Codes are written in the order given: 4000 to row 2 with Sales and P, and 5000 to
            ' row 3 with Purchases.
            excelerator.DownloadCodes(New List(Of String) From {"4000", "5000"})
            Assert.Equal({"4000", "Sales", "P"}, {CStr(_sheet.Cell("A2")).Trim(), CStr(_sheet.Cell("B2")).Trim(), CStr(_sheet.Cell("C2")).Trim()})
            Assert.Equal("Purchases", CStr(_sheet.Cell("B3")).Trim())
        End Sub

        <Fact>
        Public Sub DownloadedCostCentresAreWrittenToTheirRows()
            Dim excelerator = _sheet.CostCentres(licensed:=True)
            Assert.Empty(excelerator.ValidateRanges())
            excelerator.DownloadCodes(New List(Of String) From {"100", "200"})
            ' The second code, 200, lands in D3, below the first.
            Assert.Equal({"100", "Head office", "200"}, {CStr(_sheet.Cell("D2")).Trim(), CStr(_sheet.Cell("E2")).Trim(), CStr(_sheet.Cell("D3")).Trim()})
        End Sub

        <Fact>
        Public Sub DownloadedPostingCodesAreWrittenToTheirRows()
            Dim excelerator = _sheet.PostingCodes(licensed:=True)
            Assert.Empty(excelerator.ValidateRanges())
            excelerator.DownloadCodes(New List(Of String) From {"200-4000"})
            ' The posting code's description goes to column I, past the account code and cost
            ' centre columns.
            Assert.Equal({"200-4000", "Sales branch"}, {CStr(_sheet.Cell("F2")).Trim(), CStr(_sheet.Cell("I2")).Trim()})
        End Sub

        <Fact>
        Public Sub TheSheetsAccountCodesAreSaved()
            ' Row writes its values across from column A on the given row.
            _sheet.Row(2, "7000", "Wages", "P")
            _sheet.Row(3, "7100", "Pensions", "P")
            Dim excelerator = _sheet.AccountCodes(licensed:=True)
            Dim lowContention As Boolean
            ' Captures the batch's LowContention flag once the sheet has been loaded.
            AddHandler excelerator.AfterLoadSheet, Sub(batch) lowContention = batch.LowContention
            excelerator.SaveBatch()
            ' Low contention is on while the user has not turned it off; 113's DAOs then open their own transaction.
            Assert.True(lowContention)
            ' Scalar reads straight from the demo database. The sheet's user is printed if the
            ' check fails.
            Assert.True("Wages".Equals(_sheet.Scalar("select description from nlaccm where account_code = '7000'")), _sheet.User.ToString())
            Assert.Equal("Pensions", _sheet.Scalar("select description from nlaccm where account_code = '7100'"))
        End Sub

        <Fact>
        Public Sub TheSheetsCostCentresAreSaved()
            ' Empty strings fill A to C, so the cost centre lands in D and E.
            _sheet.Row(2, "", "", "", "300", "Warehouse")
            _sheet.CostCentres(licensed:=True).SaveBatch()
            Assert.True("Warehouse".Equals(_sheet.Scalar("select long_description from nlcostm where cost_code = '300'")), _sheet.User.ToString())
        End Sub

        <Fact>
        Public Sub APostingCodeIsMadeFromItsCostCentreAndAccount()
            ' Only the code column (F) is filled; the test expects account code 2200 to come from
            ' the part after the cost centre.
            _sheet.Row(2, "", "", "", "", "", "200-2200")
            _sheet.PostingCodes(licensed:=True).SaveBatch()
            Assert.True("2200".Equals(_sheet.Scalar("select account_code from nlmastm where nominal_code = '200-2200'")), _sheet.User.ToString())
            Assert.Equal("Branch VAT control", _sheet.Scalar("select description from nlmastm where nominal_code = '200-2200'"))
        End Sub

        <Fact>
        Public Sub NewPostingCodesUnderOneNewCostCentreStoreItsHeaderOnce()
            _sheet.Row(2, "", "", "", "400", "Depot")
            ' Cost centre 400 is saved in its own batch before the posting codes that use it.
            _sheet.CostCentres(licensed:=True).SaveBatch()
            _sheet.Clear()
            _sheet.Row(2, "", "", "", "", "", "400-4000")
            _sheet.Row(3, "", "", "", "", "", "400-5000")
            _sheet.Row(4, "", "", "", "", "", "200-5000")
            _sheet.PostingCodes(licensed:=True).SaveBatch()
            ' Both new codes list the header 400; the second finds it stored by the first.
            Assert.Contains(_sheet.User.Messages, Function(m) m.StartsWith("No of record(s) Added : 3"))
            ' Four rows match: header 400 plus the three codes. A second copy of the header would
            ' make five.
            Assert.Equal(4L, Convert.ToInt64(_sheet.Scalar("select count(*) from nlmastm where nominal_code in ('400', '400-4000', '400-5000', '200-5000')")))
        End Sub

        <Fact>
        Public Sub AnUnknownCostCentreFailsItsRow()
            ' Sheet rows 2 and 3 are sources 1 and 2, so the error on source 2 is 900-4000 and its
            ' unknown cost centre 900.
            _sheet.Row(2, "", "", "", "", "", "100-4000")
            _sheet.Row(3, "", "", "", "", "", "900-4000")
            _sheet.PostingCodes(licensed:=True).ValidateBatch()
            Assert.Contains(_sheet.User.Errors, Function(e) e.MessageId = "CreatePCUsingCostCentresValidator.InvalidCostCentre" AndAlso e.SourceId = 2)
            ' Row 1's posting code is the demo company's: only a warning that it exists.
            Assert.DoesNotContain(_sheet.User.Errors, Function(e) e.SourceId = 1 AndAlso Not TypeOf e Is Prilelia.DTO.Base.WarningMessageDTO)
        End Sub

        <Fact>
        Public Sub AnUnlicensedSaveStopsAtTheLicence()
            _sheet.Row(2, "7200", "Bonuses", "P")
            ' The default licence check is left in place, so the save throws.
            Assert.Throws(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(Sub() _sheet.AccountCodes().SaveBatch())
            ' Nothing was written, so the query finds no row and Scalar returns Nothing.
            Assert.Null(_sheet.Scalar("select description from nlaccm where account_code = '7200'"))
        End Sub
    End Class
End Namespace
