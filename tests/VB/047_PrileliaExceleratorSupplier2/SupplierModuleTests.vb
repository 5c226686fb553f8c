Imports Xunit

Namespace IxleVoMasterModules

    ''' <summary>The supplier factory as the module definition names it, with its objects in reach.</summary>
    Public Class SuppliersFactory
        Inherits Prilelia.Excelerator.Supplier2.ExceleratorFactory
        Public Function GetObject(Of T)(name As String) As T
            ' Finds an object by name in the factory's ApplicationContext. DirectCast throws when
            ' the object is not a T.
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    Public Class SupplierSheet
        Inherits MasterSheet
        Public Sub New()
            ' Each pair ties a SupplierDTO field to the sheet column that holds it, from A for the
            ' account code to D for the VAT type.
            MyBase.New(("SupplierDTO.AccountCode", "A"), ("SupplierDTO.Name", "B"), ("SupplierDTO.CurrencyCode", "C"), ("SupplierDTO.VATType", "D"))
        End Sub

        Public Function Suppliers(Optional licensed As Boolean = False) As Prilelia.Excelerator.Supplier2.SupplierExcelerator
            ' Each call makes a new factory and module. The API's licence check is replaced only
            ' when licensed is True, which is what AnUnlicensedSaveStopsAtTheLicence relies on.
            Dim factory As New SuppliersFactory()
            Dim excelerator = Create(factory)
            If licensed Then factory.GetObject(Of Prilelia.IxleVo.Supplier2.SupplierAPI)("SupplierAPI").LicenceCheck = New LicensedCheck()
            Return CType(excelerator, Prilelia.Excelerator.Supplier2.SupplierExcelerator)
        End Function
    End Class

    ''' <summary>The supplier module (047) as its factory and objects join it, over 120 on the demo company.</summary>
    <Collection("IxleVo standard")>
    Public Class SupplierModuleTests
        Implements IClassFixture(Of SupplierSheet)

        Private ReadOnly _sheet As SupplierSheet

        Public Sub New(sheet As SupplierSheet)
            ' xUnit shares one SupplierSheet across the class but makes a new test-class instance
            ' for each test, so clearing here resets the sheet before every test.
            _sheet = sheet
            _sheet.Clear()
        End Sub

        <Fact>
        Public Sub DownloadedSuppliersAreWrittenToTheirRows()
            ' The download list is a WPF window: the ranges are checked as before it opens, then the
            ' accounts it would return are downloaded.
            Dim excelerator = _sheet.Suppliers(licensed:=True)
            ' An empty list means the sheet's named ranges are what the module expects before it
            ' downloads.
            Assert.Empty(excelerator.ValidateRanges())
            excelerator.DownloadCodes(New List(Of String) From {"S001"})
            ' Cells are trimmed before comparing, so padding in the returned values does not fail
            ' the check; column D is not checked.
            Assert.Equal({"S001", "Crane Components", "GBP"}, {CStr(_sheet.Cell("A2")).Trim(), CStr(_sheet.Cell("B2")).Trim(), CStr(_sheet.Cell("C2")).Trim()})
        End Sub

        <Fact>
        Public Sub TheSheetsSuppliersAreSaved()
            _sheet.Row(2, "S010", "Echo Foods", "GBP", "EU")
            ' Row 3 leaves the VAT type in column D empty.
            _sheet.Row(3, "S011", "Foxtrot Farms", "EUR")
            _sheet.Suppliers(licensed:=True).SaveBatch()
            ' The save is checked in the plsuppm table, not the sheet; the failure message shows
            ' User's ToString.
            Assert.True("Echo Foods".Equals(_sheet.Scalar("select name from plsuppm where supplier = 'S010'")), _sheet.User.ToString())
            Assert.Equal("EUR", _sheet.Scalar("select currency from plsuppm where supplier = 'S011'"))
        End Sub

        <Fact>
        Public Sub AnUnknownVATTypeOrCurrencyFailsItsRow()
            _sheet.Row(2, "S012", "Golf Goods", "GBP", "EU")
            _sheet.Row(3, "S013", "Hotel Supplies", "GBP", "XX")
            _sheet.Row(4, "S015", "Juliet Joinery", "XXX", "EU")
            _sheet.Suppliers(licensed:=True).ValidateBatch()
            ' SourceId counts data rows from 1, starting at sheet row 2. So the bad VAT type "XX"
            ' on sheet row 3 is SourceId 2, and the currency "XXX" on sheet row 4 is SourceId 3.
            Assert.Contains(_sheet.User.Errors, Function(e) e.SourceId = 2 AndAlso e.MessageId.StartsWith("VatTypeValidator"))
            Assert.Contains(_sheet.User.Errors, Function(e) e.SourceId = 3 AndAlso e.MessageId = "CurrencyValidatorException.InvalidCurrency")
            ' Warnings on the valid first row are allowed; only a non-warning error for SourceId 1
            ' fails.
            Assert.DoesNotContain(_sheet.User.Errors, Function(e) e.SourceId = 1 AndAlso Not TypeOf e Is Prilelia.DTO.Base.WarningMessageDTO)
            ' ValidateBatch writes nothing, so even the valid row's S012 is absent from the table.
            Assert.Null(_sheet.Scalar("select name from plsuppm where supplier = 'S012'"))
        End Sub

        <Fact>
        Public Sub TheSheetsBrowsesListTheCompanysSuppliersAndCodes()
            ' What the browses' windows (WPF) would list, through the module's browse API.
            Dim source = CType(_sheet.Suppliers().ExcelMetaDataSource, Prilelia.Excelerator.Supplier2.SupplierExcelMetaDataSource)
            ' The analysis codes browse is cast to its concrete type to reach its
            ' FinanceBrowseAPI.
            Dim analysis = CType(source.AnalysisCodesBrowse, Prilelia.Excelerator.IxleVo.Finance.Browse.PLAnalysisCodes).FinanceBrowseAPI
            ' Each browse API is called directly, and its codes are trimmed before matching.
            Assert.Contains("S001", source.SupplierBrowse.FinanceBrowseAPI.GetSuppliers().Select(Function(a) a.AccountCode.Trim()))
            Assert.Contains("AREA1", analysis.GetSupplierAnalysisCodes(Prilelia.IxleVo.Finance.Types.analysisCodeType.A).Select(Function(c) c.Code.Trim()))
            Assert.Contains("R5", source.RetentionCodeBrowse.FinanceBrowseAPI.GetRetentionCodes().Select(Function(r) r.RetentionCode.Trim()))
            Assert.Contains("FR", source.DespatchStatusBrowse.FinanceBrowseAPI.GetECVatRegistration().Select(Function(s) s.ECState.Trim()))
        End Sub

        <Fact>
        Public Sub AnUnlicensedSaveStopsAtTheLicence()
            _sheet.Row(2, "S014", "India Imports", "GBP")
            ' Suppliers without licensed keeps the API's own check, so SaveBatch throws the
            ' licence exception and S014 is never stored.
            Assert.Throws(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(Sub() _sheet.Suppliers().SaveBatch())
            Assert.Null(_sheet.Scalar("select name from plsuppm where supplier = 'S014'"))
        End Sub
    End Class
End Namespace
