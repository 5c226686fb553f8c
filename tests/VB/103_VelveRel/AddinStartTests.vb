Imports AddinExpress.MSO
Imports Prilelia.Excelerator.IxleVo.Distribution.Browse
Imports Prilelia.Excelerator.IxleVo.Standard
Imports Prilelia.Excelerator.NLJournals2
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.UserControls
Imports Prilelia.Excelerator.Types.Configuration
Imports Prilelia.Excelerator.Types.Exceptions
Imports Prilelia.Excelerator.UI.Helpers
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Sage1000.UI.Services
Imports Tests.IxleVoStandard
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

Namespace VelveRelAddin

    ''' <summary>Excel with the IxleVo add-in started in Excel's order, as the host example starts it.</summary>
    Public Class StartedAddin
        ''' <summary>
        ''' One Excel instance and one add-in, created once by the class fixture and shared by every
        ''' test in the class.
        ''' </summary>
        Public ReadOnly Property Excel As New Microsoft.Office.Interop.Excel.Application()
        Public ReadOnly Property Addin As New VelveRel.AddinModule()

        Public Sub New()
            ' The add-in is connected, its workbook ribbon is created, a workbook is opened, and
            ' only then is startup completed. This gives the tests an active sheet from the start.
            Addin.OnConnection(Excel)
            Addin.OnRibbonCreate("Microsoft.Excel.Workbook")
            Excel.Workbooks.Add()
            Addin.OnStartupComplete()
        End Sub

        ''' <summary>The add-in's loader: the one its container holds.</summary>
        Public ReadOnly Property Loader As ExceleratorLoader
            Get
                ' Resolved from the add-in's container on each access, so tests get the
                ' container's loader rather than a copy held by the fixture.
                Return ContainerProvider.GetContainer().Resolve(Of ExceleratorLoader)()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Belonging to this xUnit collection keeps these tests from running in parallel with others on
    ''' the same database. The collection also supplies the StandardDatabase passed to the
    ''' constructor.
    ''' </summary>
    <Collection("IxleVo standard")>
    Public Class AddinStartTests
        Implements IClassFixture(Of StartedAddin)

        ''' <summary>
        ''' Full type name of the journals factory. The add-in's invoke methods resolve the factory
        ''' from this name, and an unknown name fails as the Payroll case shows.
        ''' </summary>
        Private Const JournalsFactory As String = "Prilelia.Excelerator.NLJournals2.ExceleratorFactory"
        Private ReadOnly _started As StartedAddin
        Private ReadOnly _db As StandardDatabase

        Public Sub New(started As StartedAddin, db As StandardDatabase)
            _started = started
            _db = db
        End Sub

        ''' <summary>A module as the loader makes it, on the demo company's database.</summary>
        Private Function ModuleOf(caption As String) As Object
            ' Points the connection at the "ixlevo" model and waits for the save to finish, so the
            ' definitions are read and the module is built against the demo database.
            _db.ConnectionService().SaveConnectionSettings(New DBConnectionParametersArgs(_db.Model("ixlevo"))).Wait()
            Dim definitions = _started.Loader.AssemblyDefinitionsDAO.GetData()
            ' The definition list is searched by caption, and its index is what CreateObject takes
            ' to build the module.
            Return _started.Loader.AssemblyLoader.CreateObject(definitions.FindIndex(Function(m) m.Caption = caption))
        End Function

        Private Function JournalsModule() As NLJournalsExcelerator
            Return CType(ModuleOf("NL Journals"), NLJournalsExcelerator)
        End Function

        ''' <summary>A workbook of its own with a journal in the journal ranges, marked for the module's browses.</summary>
        Private Function JournalBook(journals As NLJournalsExcelerator) As Excel.Workbook
            Dim book = _started.Excel.Workbooks.Add()
            Dim sheet = CType(book.ActiveSheet, Excel.Worksheet)
            For Each range In {("NLJournalDTO.Description", "A"), ("NLJournalDTO.Dated", "B"), ("NLJournalDTO.EffectiveDate", "C"), ("NLJournalDetailDTO.NominalCode", "D"),
                               ("NLJournalDetailDTO.TransactionValue", "E"), ("NLJournalDTO.ItemNo", "F"), ("NLJournalDetailDTO.TransCurrencyCode", "G")}
                ' Each range name is "SheetName__DTO.Property" and covers rows 2 to 5 of one
                ' column. For example, Description becomes =SheetName!$A$2:$A$5.
                book.Names.Add(sheet.Name & "__" & range.Item1, "=" & sheet.Name & "!$" & range.Item2 & "$2:$" & range.Item2 & "$5")
            Next
            ' Without this marker, a Ctrl+F2 on the workbook finds no browse, as the marker-less
            ' test shows.
            journals.SpreadsheetAPI.AddMarkerToWorkbook(journals.BrowseComponentName)
            ' One journal line in row 2: description, date, nominal code, value 100 and currency
            ' GBP. EffectiveDate (C) and ItemNo (F) are left empty.
            sheet.Range("A2").Value = "Accrual"
            sheet.Range("B2").Value = New Date(2026, 3, 10)
            sheet.Range("D2").Value = "100-4000"
            sheet.Range("E2").Value = 100
            sheet.Range("G2").Value = "GBP"
            Return book
        End Function

        <Fact>
        Public Sub TheRibbonAndTheCommandBarShowTheModulesInTheirOrder()
            Dim tab = Assert.Single(_started.Addin.ComponentsOf(Of ADXRibbonTab)())
            ' Only visible groups are counted and compared, in ribbon order.
            Dim groups = tab.Controls.Where(Function(g) g.Visible).Select(Function(g) g.Caption).ToList()
            ' Context menus are also command bars, so they are excluded before requiring exactly
            ' one bar.
            Dim bar = Assert.Single(_started.Addin.ComponentsOf(Of ADXCommandBar)().Where(Function(b) Not TypeOf b Is ADXContextMenu))

            Assert.Equal("IxleVo Excelerator", tab.Caption)
            Assert.Equal({"IxleVo Excelerator", "NL Journals", "PL Invoices", "Cash Book"}, groups.Take(4))
            ' Beyond the first four groups checked by name, the tab shows 17 visible groups in
            ' all.
            Assert.Equal(17, groups.Count)
            Dim menu = Assert.IsType(Of ADXCommandBarPopup)(Assert.Single(bar.Controls))
            Dim items = menu.Controls.Select(Function(c) c.Caption).ToList()
            Assert.Equal({"Connections", "Info", "Help", "NL Journals"}, items.Take(4))
            ' The fourth popup item (index 3) is the NL Journals submenu, and these are its
            ' commands in order.
            Assert.Equal({"Validate", "Save", "Download Posted", "Download Unposted"}, CType(menu.Controls(3), ADXCommandBarPopup).Controls.Select(Function(c) c.Caption))
        End Sub

        <Fact>
        Public Sub AVbaCallRunsTheModuleTheLoaderNames()
            ' The NL journals module is made and run on the empty sheet, which lacks its key range.
            Dim ran = Assert.ThrowsAny(Of Exception)(Sub() _started.Addin.InvokeMenuOption(Nothing, "NL Journals", "ValidateBatch"))
            ' An unknown module caption and an unknown factory type fail with different exception
            ' types, one from Types.Exceptions and one from Exceptions, each with its own message.
            Dim noModule = Assert.Throws(Of ExceleratorException)(Sub() _started.Addin.InvokeMenuOption(Nothing, "Payroll", "ValidateBatch"))
            Dim noType = Assert.Throws(Of Prilelia.Excelerator.Exceptions.ExceleratorException)(Sub() _started.Addin.InvokeExceleratorMethod("Payroll.ExceleratorFactory", "ValidateBatch"))

            ' Compared by type name on the innermost exception. The full exception text is given
            ' as the failure message.
            Assert.True(ran.GetBaseException().GetType().Name = "KeyRangeMissingExException", ran.GetBaseException().ToString())
            Assert.Equal("Module Payroll not found", noModule.Message)
            Assert.Equal("Assembly type Payroll.ExceleratorFactory not found", noType.Message)
        End Sub

        <Fact>
        Public Sub CtrlF2FindsNoBrowseOnASheetNoModuleMarks()
            ' Calls the loader as Ctrl+F2 does, on the fixture's own workbook, which no module has
            ' marked.
            Dim result = _started.Loader.InvokeBrowse()

            Assert.Equal((False, "No browse available for this cell"), (result.Item1, result.Item2))
        End Sub

        <Fact>
        Public Sub TheMenuAndCtrlF2OnAJournalsCurrencyCellOpenItsBrowseOnTheCell()
            Dim journals = JournalsModule()
            Dim book = JournalBook(journals)
            Dim sheet = CType(book.ActiveSheet, Excel.Worksheet)
            Try
                sheet.Range("G3").Value = "USD"
                Dim currencyCode = CType(journals.ExcelMetaDataSource, NLJournalsExcelMetaDataSource).CurrencyCodeBrowse
                ' The browse shows its window, which is WPF and does not load here.
                sheet.Range("G2").Select()
                _started.Excel.UserRightClick(sheet.Range("G2"))
                ' Right-clicking G2 adds this item to the Cell menu. Its Execute throws once the
                ' WPF window fails, but by then the browse has read G2, so EnteredValue is GBP.
                Dim browseRecords = _started.Excel.CommandBars("Cell").Controls.Cast(Of Microsoft.Office.Core.CommandBarControl)().Single(Function(c) c.Caption = "Brow&se Records")
                Assert.ThrowsAny(Of Exception)(Sub() browseRecords.Execute())
                Assert.Equal("GBP", currencyCode.EnteredValue)

                sheet.Range("G3").Select()
                ' The Ctrl+F2 path from G3 reaches the same browse object and reads USD.
                ' CurrentRange.Key gives the range's full property name.
                Assert.ThrowsAny(Of Exception)(Sub() _started.Loader.InvokeBrowse())
                Assert.Equal(("NLJournalDetailDTO.TransCurrencyCode", "USD"), (currencyCode.CurrentRange.Key(), currencyCode.EnteredValue))
            Finally
                ' Closed whatever the outcome, so later tests sharing this Excel see only the
                ' fixture's workbook.
                book.Close()
            End Try
        End Sub

        <Fact>
        Public Sub CtrlF2AndFastEntryOnAStockUnitOrSupplierCellOpenItsBrowseOnTheCompanysList()
            Dim stock = CType(ModuleOf("Stock"), Prilelia.Excelerator.Stock.Excelerator)
            Dim book = _started.Excel.Workbooks.Add()
            Dim sheet = CType(book.ActiveSheet, Excel.Worksheet)
            Try
                ' Same "SheetName__DTO.Property" naming over rows 2 to 5 as the journal book, here
                ' for four stock columns.
                For Each range In {("StockDTO.Warehouse", "A"), ("StockDTO.Product", "B"), ("StockDTO.UnitCode", "C"), ("StockDTO.Supplier", "D")}
                    book.Names.Add(sheet.Name & "__" & range.Item1, "=" & sheet.Name & "!$" & range.Item2 & "$2:$" & range.Item2 & "$5")
                Next
                stock.SpreadsheetAPI.AddMarkerToWorkbook(stock.BrowseComponentName)
                sheet.Range("C2").Value = "EACH"
                Dim source = CType(stock.ExcelMetaDataSource, Prilelia.Excelerator.Stock.StockExcelMetaDataSource)
                Dim units = CType(source.StockUnits, StockUnits)
                Dim suppliers = CType(source.Suppliers, Suppliers)

                ' The browses show their windows, which are WPF and do not load here.
                sheet.Range("C2").Select()
                Assert.ThrowsAny(Of Exception)(Sub() _started.Loader.InvokeBrowse())
                Assert.Equal(("StockDTO.UnitCode", "EACH"), (units.CurrentRange.Key(), units.EnteredValue))
                ' With fast entry on, typing into a supplier cell opens the suppliers browse. The
                ' assignment throws when the window fails, yet the browse keeps the typed "S00"
                ' and IsFastEntry is True.
                stock.StartFastEntry()
                Assert.ThrowsAny(Of Exception)(Sub() sheet.Range("D3").Value = "S00")
                Assert.Equal(("StockDTO.Supplier", "S00", True), (suppliers.CurrentRange.Key(), suppliers.EnteredValue, suppliers.IsFastEntry))
                ' What the windows would list: the company's units and suppliers.
                Assert.Contains("EACH", units.DistributionBrowseAPI.GetStockUnits().Select(Function(u) u.UnitCode))
                Assert.Contains("S001", suppliers.DistributionBrowseAPI.GetSuppliers().Select(Function(a) a.AccountCode))
            Finally
                ' Fast entry is stopped before the book closes so that it does not stay on for
                ' other tests.
                stock.StopFastEntry()
                book.Close()
            End Try
        End Sub

        <Fact>
        Public Sub AVbaSaveWithoutAUserIsConfirmedAndReachesTheLicenceCheck()
            Dim journals = JournalsModule()
            Dim book = JournalBook(journals)
            Try
                ' Sets the property through its setter's accessor name, as a VBA caller going
                ' through the add-in would.
                _started.Addin.InvokeExceleratorMethod(JournalsFactory, "set_NonInteractiveMode", True)

                Dim refused = Assert.ThrowsAny(Of Exception)(Sub() _started.Addin.InvokeSaveMethod(JournalsFactory, "SaveBatch"))

                ' The innermost exception is the licence failure, so the save went past
                ' confirmation and stopped only at the licence check.
                Assert.IsType(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(refused.GetBaseException())
            Finally
                ' Set back on the module whether or not the save threw.
                journals.NonInteractiveMode = False
                book.Close()
            End Try
        End Sub

        Private Shared Function Ranges(tree As IEnumerable(Of RangeVM)) As IEnumerable(Of RangeVM)
            ' Flattens the range tree in pre-order: each range, then all of its descendants,
            ' recursing until ChildRanges is empty.
            Return tree.SelectMany(Function(r) {r}.Concat(Ranges(r.ChildRanges)))
        End Function

        <Fact>
        Public Sub TheDesignerPutsARangeAndTheBrowseMarkerOnTheSheet()
            Dim journals = JournalsModule()
            Dim book = _started.Excel.Workbooks.Add()
            Dim sheet = CType(book.ActiveSheet, Excel.Worksheet)
            Try
                Dim ribbon = _started.Loader.ModuleRibbonLoader
                ' The designer as the Design button makes it for its pane (WPF).
                Dim designer = New DesignerViewModelFactory(journals.SpreadsheetAPI, journals.RangeGroupStatusCache, ribbon.BrowseMarkerChangeHandler, ribbon.ExConfiguration,
                                                            Function() journals.ValidateRangesNoUI().ToList(), journals.BrowseComponentName, ribbon.EventPublisher, Nothing).CreateViewModel()
                sheet.Range("G2").Select()
                ' The selected cell G2 and a size of 4 decide where a range goes: four rows from
                ' G2, that is G2:G5.
                designer.RangeSize = 4

                Ranges(designer.ChildRanges).Single(Function(r) r.FullPropertyName = "NLJournalDetailDTO.TransCurrencyCode").IsOnSheet = True
                Dim addBrowse = designer.Options.Single(Function(o) o.Title = "Add Browse")
                addBrowse.IsActive = True
                ' The option is first made active and then invoked with itself, as a click on it
                ' would.
                addBrowse.OnSelected.Invoke(addBrowse)

                ' The currency range now refers to $G$2:$G$5, built from the selection and the
                ' range size.
                Assert.Equal("=" & sheet.Name & "!$G$2:$G$5", CStr(book.Names.Item(sheet.Name & "__NLJournalDetailDTO.TransCurrencyCode").RefersTo))
                Assert.True(journals.SpreadsheetAPI.IsMarkerAdded(journals.BrowseComponentName))
            Finally
                book.Close()
            End Try
        End Sub

        <Fact>
        Public Sub TheSettingsButtonChoosesThePaneDesignShowsItsDesignerIn()
            Dim journals = JournalsModule()
            Dim ribbon = _started.Loader.ModuleRibbonLoader
            ' The settings as they were before, saved back in Finally so that the changed pane
            ' choice does not outlast this test.
            Dim before = ribbon.ExConfiguration.GetExceleratorSettings()
            ' The tab's first control is the product group that holds the Settings button.
            Dim product = CType(Assert.Single(_started.Addin.ComponentsOf(Of ADXRibbonTab)()).Controls(0), ADXRibbonGroup)
            Try
                product.Controls.OfType(Of ADXRibbonButton)().Single(Function(b) b.Caption = "Settings").PerformClick()
                ' The settings entry itself opens in the right panel.
                Dim settingsPane = CType(_started.Loader.PaneProvider.GetPane(DisplayOptions.RightPanel), EnhancedTaskPane)
                Dim entry = settingsPane.Controls.OfType(Of EnterExceleratorSettings)().Single()
                entry.DisplayDesigner.SelectedItem = "LeftPanel"
                entry.cmdSave.PerformClick()

                ' Design builds the designer's view model, then shows it (WPF) in the pane the setting names.
                Dim designer = New DesignerViewModelFactory(journals.SpreadsheetAPI, journals.RangeGroupStatusCache, ribbon.BrowseMarkerChangeHandler, ribbon.ExConfiguration,
                                                            Function() journals.ValidateRangesNoUI().ToList(), journals.BrowseComponentName, ribbon.EventPublisher, Nothing).CreateViewModel()
                ' The designer's pane is looked up from the saved DisplayDesigner setting. Because
                ' it differs from the settings pane, LeftPanel took effect.
                Dim designerPane = ribbon.PaneProvider.GetPane(ribbon.ExConfiguration.GetExceleratorSettings().DisplayDesigner)

                Assert.NotEmpty(designer.ChildRanges)
                Assert.NotNull(designerPane)
                Assert.NotSame(settingsPane, designerPane)
            Finally
                ribbon.ExConfiguration.SaveExceleratorSettings(before)
            End Try
        End Sub

        <Fact>
        Public Sub AnOptionSavedAsTheOptionsWindowSavesItIsWhatTheModuleReads()
            Dim journals = JournalsModule()
            ' The window (WPF) lists the options of the service the module hands it, and saves them all on OK.
            Dim options = journals.OptionsConfigurationService.GetAllOptions()
            ' Single requires exactly one option with this key.
            Dim ignoreZeroLines = options.Single(Function(o) o.Key = "IgnoreZeroValueLines")
            Try
                ignoreZeroLines.KeyValue = "True"
                ' The whole list is saved, as the window does on OK.
                journals.OptionsConfigurationService.SaveOptions(options)

                ' The provider parses the stored string "True" as a boolean.
                Assert.True(journals.OptionsConfigurationProvider.GetBooleanValue("IgnoreZeroValueLines"))
            Finally
                ' The option is set back to "False" and saved again whether or not the check
                ' passed.
                ignoreZeroLines.KeyValue = "False"
                journals.OptionsConfigurationService.SaveOptions(options)
            End Try
        End Sub
    End Class
End Namespace
