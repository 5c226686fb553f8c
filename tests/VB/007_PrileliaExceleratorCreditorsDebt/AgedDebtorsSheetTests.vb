Imports System.Diagnostics
Imports System.IO
Imports Autofac
Imports Autofac.Events
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.IxleVo.Standard
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.Sage1000.UI.Models
Imports Prilelia.Sage1000.UI.Services
Imports Xunit

Namespace IxleVoAgedDebtorsSheet

    ''' <summary>What the add-in's dialogs answer (yes) and the results they are shown.</summary>
    Public Class AddinDialogs
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of ValidationResultsAlertEvent), IHandleEvent(Of BusinessErrorDTOEvent)

        ''' <summary>
        ''' Each fault is kept as MessageId, a colon and SourceId, e.g. a message on source 3 is
        ''' recorded as "MessageId:3".
        ''' </summary>
        Public ReadOnly Property Faults As New List(Of String)

        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            ' Confirmations are always answered yes, so module calls proceed without a dialog.
            e.Result = True
        End Sub

        Public Sub Handle(e As ValidationResultsAlertEvent) Implements IHandleEvent(Of ValidationResultsAlertEvent).Handle
            Faults.AddRange(e.validationResults.Select(Function(x) x.MessageId & ":" & CStr(x.SourceId)))
        End Sub

        Public Sub Handle(e As BusinessErrorDTOEvent) Implements IHandleEvent(Of BusinessErrorDTOEvent).Handle
            Faults.Add(e.ErrorMessageDto.MessageId & ":" & CStr(e.ErrorMessageDto.SourceId))
        End Sub
    End Class

    ''' <summary>The module's factory, with the server API's licence check behind the double.</summary>
    Public Class LicensedFactory
        Inherits Prilelia.Excelerator.CreditorsDebtors.ExceleratorFactory

        Protected Overrides Function InternalCreateExcelerator(parentScope As ILifetimeScope) As Prilelia.Excelerator.Core.ExceleratorBase
            Dim excelerator = MyBase.InternalCreateExcelerator(parentScope)
            ' The server API is fetched by name after the base factory has created the module, and
            ' its licence check is replaced then.
            CType(ApplicationContext.GetObject("AgedDebtorsAPI"), Prilelia.IxleVo.AgedDebtors.AgedDebtorsAPI).LicenceCheck = New LicenceCheckDouble()
            Return excelerator
        End Function
    End Class

    ''' <summary>The licence check the program hands the server API, as licensed.</summary>
    Public Class LicenceCheckDouble
        Implements Prilelia.API.Types.Core.ILicenceCheck

        Public Function GetLicenceSummary(productCode As String) As Prilelia.API.Types.Licence.LicenceDataDTO Implements Prilelia.API.Types.Core.ILicenceCheck.GetLicenceSummary
            ' Every product code gets a licensed Standard summary.
            Return New Prilelia.API.Types.Licence.LicenceDataDTO() With {.IsLicenced = True, .LicenceType = Prilelia.API.Types.Licence.LicenceType.Standard}
        End Function

        Public ReadOnly Property LicenceType As Prilelia.API.Types.Licence.LicenceType = Prilelia.API.Types.Licence.LicenceType.Standard Implements Prilelia.API.Types.Core.ILicenceCheck.LicenceType
    End Class

    ''' <summary>
    ''' An aged debtors sheet in Excel: the report's date, and the items' account, number, period, second period's amount and older amount. The demo company's database, reset, with the connection saved as the connection
    ''' dialog saves it; the module as the add-in makes it: through its factory, in a scope like
    ''' the add-in's.
    ''' </summary>
    Public Class AgedDebtorsSheet
        Public ReadOnly Property Excel As New Microsoft.Office.Interop.Excel.Application()
        Public ReadOnly Property Dialogs As New AddinDialogs()
        Public ReadOnly Property [Module] As Prilelia.Excelerator.CreditorsDebtors.DebtorsExcelerator

        Public Sub New()
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            ' Walks up from the test output folder until it reaches the folder containing
            ' scripts/ixlevo-db.sh, which becomes the working root.
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            ' The database reset runs through bash from that root and is awaited; a non-zero exit
            ' stops the fixture with an exception.
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
                If reset.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/ixlevo-db.sh reset failed")
            End Using
            ' The server is the reset database's socket under the build folder of the same root.
            SaveConnection(Path.Combine(root, "build", "ixlevo-db", "mysqld.sock"))

            Dim sheet = CType(Excel.Workbooks.Add().ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            ' Each entry is a DTO member and an address: B1 holds the report date, and A4:E9 holds
            ' six item rows, one column per member.
            For Each range In {"AgedDebtorsBaseDTO.RetrospectiveDate=$B$1", "AgedDebtorsDTO.AccountCode=$A$4:$A$9", "AgedDebtorsDTO.ItemNumber=$B$4:$B$9", "AgedDebtorsDTO.PeriodNumber=$C$4:$C$9", "AgedDebtorsDTO.AgedPeriodedAmount2=$D$4:$D$9", "AgedDebtorsDTO.LaterOrOlderAmount=$E$4:$E$9"}
                Dim parts = range.Split("="c)
                ' For a sheet named Sheet1 the first entry becomes
                ' Sheet1__AgedDebtorsBaseDTO.RetrospectiveDate referring to =Sheet1!$B$1.
                Excel.ActiveWorkbook.Names.Add(sheet.Name & "__" & parts(0), "=" & sheet.Name & "!" & parts(1))
                If False Then sheet.Range(parts(1)).NumberFormat = "@"
            Next

            Dim addin As New ContainerBuilder()
            addin.RegisterEventing()
            addin.RegisterType(Of ExceleratorFactoryBase.GlobalEventHandler)().As(Of ExceleratorFactoryBase.GlobalEventHandler, IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            addin.RegisterInstance(Excel).As(Of Microsoft.Office.Interop.Excel.Application)()
            ' Dialogs is registered under the three handler interfaces it implements, so the
            ' module's events reach it.
            addin.RegisterInstance(Dialogs).AsImplementedInterfaces()
            ' The module is created through LicensedFactory, so its server API already carries the
            ' licensed check.
            [Module] = CType(CType(New LicensedFactory(), IExceleratorFactory).CreateExcelerator(addin.Build()), Prilelia.Excelerator.CreditorsDebtors.DebtorsExcelerator)
            ' Non-interactive mode is set on the module once, before any test uses it.
            [Module].NonInteractiveMode = True
        End Sub

        ''' <summary>The demo company, saved as the connection dialog saves it (no module databases).</summary>
        Private Shared Sub SaveConnection(socket As String)
            ' The services come from the global container, cast to the concrete type to reach the
            ' members the connection service needs.
            Dim services = CType(ContainerProvider.GetContainer().Resolve(Of Prilelia.Excelerator.Standard.Interfaces.IStandardExceleratorServicesProvider)(), StandardExceleratorServices)
            Dim dialog As New StandardExceleratorServices.S1000ConnectionService With {
                .ConnectionServices = services.ConnectionServices, .ConnectionConfig = services.ConnectionConfig, .ExcelCompaniesDAO = services.ExcelCompaniesDAO}
            ' The current settings are read first, so fields not set below keep their stored
            ' values.
            Dim settings = dialog.GetConnectionSettings(New Prilelia.DTO.Base.Models.TaskServiceArgs()).Result
            Dim secret As New System.Security.SecureString()
            For Each c In "ixlevo"
                secret.AppendChar(c)
            Next
            settings.Server = socket
            settings.Database = "ixlevo"
            settings.UserName = "ixlevo"
            settings.Password = secret
            settings.IntegratedSecurity = False
            settings.UseMasterConnection = False
            ' Every available module gets a configuration with an empty string.
            settings.ModulesConfigurations = settings.AvailableModules.Select(Function(m) New ModuleConfiguration(m, "")).ToList()
            ' Wait blocks until the settings are saved, before the module is created.
            dialog.SaveConnectionSettings(New DBConnectionParametersArgs(settings)).Wait()
        End Sub

        Public Function Cell(address As String) As Object
            ' Reads from the active sheet, which is the sheet the constructor added.
            Return CType(Excel.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet).Range(address).Value
        End Function

        Public Sub [Set](address As String, value As Object)
            ' Writes to the same active sheet that Cell reads.
            CType(Excel.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet).Range(address).Value = value
        End Sub
    End Class

    Public Class AgedDebtorsSheetTests
        Implements IClassFixture(Of AgedDebtorsSheet)

        Private ReadOnly _sheet As AgedDebtorsSheet

        Public Sub New(sheet As AgedDebtorsSheet)
            _sheet = sheet
        End Sub

        Private Shared Function Parameters(account As String) As Prilelia.IxleVo.Finance.Types.AgedDebtorsParameters
            ' Start and end account are the same, so the report covers that one account; the four
            ' period ends run newest first.
            Return New Prilelia.IxleVo.Finance.Types.AgedDebtorsParameters With {.StartAccount = account, .EndAccount = account, .UseInvoiceDate = True, .RetrospectiveDate = New Date(2026, 3, 31),
                .PeriodDates = {New Date(2026, 3, 31), New Date(2026, 2, 28), New Date(2026, 1, 31), New Date(2025, 12, 31)}}
        End Function

        <Fact>
        Public Sub TheAccountsOutstandingItemsAreDownloadedAgedIntoTheSheet()
            ' As Download does before it shows the form (a WPF window, which Mono can't show).
            Assert.Empty(_sheet.Module.ValidateRanges())
            ' DownloadReport returns the number of items it wrote, three for C001 starting at row
            ' 4.
            Assert.Equal(3, _sheet.Module.DownloadReport(Parameters("C001")))

            Assert.Equal({"C001", "INVA", "Period 1"}, {_sheet.Cell("A4"), CStr(_sheet.Cell("B4")).Trim(), _sheet.Cell("C4")})
            ' The second item is aged into the second period, so its amount is in column D.
            Assert.Equal({"INVB", "Period 2", "60"}, {CStr(_sheet.Cell("B5")).Trim(), _sheet.Cell("C5"), CStr(_sheet.Cell("D5"))})
            ' The third item is older than every period, so its amount is in column E.
            Assert.Equal({"INVC", "Older", "30"}, {CStr(_sheet.Cell("B6")).Trim(), _sheet.Cell("C6"), CStr(_sheet.Cell("E6"))})
            ' Row 7 is empty, so only the three items were written.
            Assert.Null(_sheet.Cell("A7"))

            ' A range without outstanding items leaves an empty report in place of the last one.
            Assert.Equal(0, _sheet.Module.DownloadReport(Parameters("C999")))
            ' Zero items is returned and row 4, which held the first item, is now empty.
            Assert.Null(_sheet.Cell("A4"))
        End Sub
    End Class
End Namespace
