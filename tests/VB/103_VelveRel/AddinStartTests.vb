Imports AddinExpress.MSO
Imports Prilelia.Excelerator.IxleVo.Standard
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Types.Exceptions
Imports Xunit

Namespace VelveRelAddin

    ''' <summary>Excel with the IxleVo add-in started in Excel's order, as the host example starts it.</summary>
    Public Class StartedAddin
        Public ReadOnly Property Excel As New Microsoft.Office.Interop.Excel.Application()
        Public ReadOnly Property Addin As New VelveRel.AddinModule()

        Public Sub New()
            Addin.OnConnection(Excel)
            Addin.OnRibbonCreate("Microsoft.Excel.Workbook")
            Excel.Workbooks.Add()
            Addin.OnStartupComplete()
        End Sub

        ''' <summary>The add-in's loader: the one its container holds.</summary>
        Public ReadOnly Property Loader As ExceleratorLoader
            Get
                Return ContainerProvider.GetContainer().Resolve(Of ExceleratorLoader)()
            End Get
        End Property
    End Class

    Public Class AddinStartTests
        Implements IClassFixture(Of StartedAddin)

        Private ReadOnly _started As StartedAddin

        Public Sub New(started As StartedAddin)
            _started = started
        End Sub

        <Fact>
        Public Sub TheRibbonAndTheCommandBarShowTheModulesInTheirOrder()
            Dim tab = Assert.Single(_started.Addin.ComponentsOf(Of ADXRibbonTab)())
            Dim groups = tab.Controls.Where(Function(g) g.Visible).Select(Function(g) g.Caption).ToList()
            Dim bar = Assert.Single(_started.Addin.ComponentsOf(Of ADXCommandBar)().Where(Function(b) Not TypeOf b Is ADXContextMenu))

            Assert.Equal("IxleVo Excelerator", tab.Caption)
            Assert.Equal({"IxleVo Excelerator", "NL Journals", "PL Invoices", "Cash Book"}, groups.Take(4))
            Assert.Equal(17, groups.Count)
            Dim menu = Assert.IsType(Of ADXCommandBarPopup)(Assert.Single(bar.Controls))
            Dim items = menu.Controls.Select(Function(c) c.Caption).ToList()
            Assert.Equal({"Connections", "Info", "Help", "NL Journals"}, items.Take(4))
            Assert.Equal({"Validate", "Save", "Download Posted", "Download Unposted"}, CType(menu.Controls(3), ADXCommandBarPopup).Controls.Select(Function(c) c.Caption))
        End Sub

        <Fact>
        Public Sub AVbaCallRunsTheModuleTheLoaderNames()
            ' The NL journals module is made and run on the empty sheet, which lacks its key range.
            Dim ran = Assert.ThrowsAny(Of Exception)(Sub() _started.Addin.InvokeMenuOption(Nothing, "NL Journals", "ValidateBatch"))
            Dim noModule = Assert.Throws(Of ExceleratorException)(Sub() _started.Addin.InvokeMenuOption(Nothing, "Payroll", "ValidateBatch"))
            Dim noType = Assert.Throws(Of Prilelia.Excelerator.Exceptions.ExceleratorException)(Sub() _started.Addin.InvokeExceleratorMethod("Payroll.ExceleratorFactory", "ValidateBatch"))

            Assert.True(ran.GetBaseException().GetType().Name = "KeyRangeMissingExException", ran.GetBaseException().ToString())
            Assert.Equal("Module Payroll not found", noModule.Message)
            Assert.Equal("Assembly type Payroll.ExceleratorFactory not found", noType.Message)
        End Sub

        <Fact>
        Public Sub CtrlF2FindsNoBrowseOnASheetNoModuleMarks()
            Dim result = _started.Loader.InvokeBrowse()

            Assert.Equal((False, "No browse available for this cell"), (result.Item1, result.Item2))
        End Sub
    End Class
End Namespace
