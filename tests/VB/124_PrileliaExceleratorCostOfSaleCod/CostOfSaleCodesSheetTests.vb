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

Namespace IxleVoCostOfSaleCodesSheet

    ''' <summary>What the add-in's dialogs answer (yes, also to go on past a warning) and the results they are shown.</summary>
    Public Class AddinDialogs
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of ValidationResultsAlertEvent), IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of BusinessWarningUIEvent)

        ''' <summary>
        ''' Faults collects every validation result and business error as "MessageId:SourceId", so a
        ''' test can match a row with a suffix such as ":2".
        ''' </summary>
        Public ReadOnly Property Faults As New List(Of String)

        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            ' Every confirmation is answered yes.
            e.Result = True
        End Sub

        Public Sub Handle(e As ValidationResultsAlertEvent) Implements IHandleEvent(Of ValidationResultsAlertEvent).Handle
            Faults.AddRange(e.validationResults.Select(Function(x) x.MessageId & ":" & CStr(x.SourceId)))
        End Sub

        ''' <summary>
        ''' Keys of the warnings already answered: MessageId followed directly by SourceId2.
        ''' </summary>
        Private ReadOnly _answered As New HashSet(Of String)

        ''' <summary>A warning shown again for the record it was answered for is declined, so a save that asks for ever stops.</summary>
        Public Sub Handle(e As BusinessWarningUIEvent) Implements IHandleEvent(Of BusinessWarningUIEvent).Handle
            ' HashSet.Add returns True only the first time a key is added: a warning for record 3
            ' is continued once and declined when it comes again for record 3.
            e.WarningArgs.ContinueSelected = _answered.Add(e.WarningArgs.WarningData.MessageId & e.WarningArgs.WarningData.SourceId2.ToString())
        End Sub

        Public Sub Handle(e As BusinessErrorDTOEvent) Implements IHandleEvent(Of BusinessErrorDTOEvent).Handle
            Faults.Add(e.ErrorMessageDto.MessageId & ":" & CStr(e.ErrorMessageDto.SourceId))
        End Sub
    End Class

    ''' <summary>The module's factory, with the server API's licence check behind the double.</summary>
    Public Class LicensedFactory
        Inherits Prilelia.Excelerator.CostOfSaleCodes.ExceleratorFactory

        ''' <summary>
        ''' The base builds the module first; then the CostOfSaleCodesAPI object is fetched from
        ''' ApplicationContext and its LicenceCheck replaced with the double.
        ''' </summary>
        Protected Overrides Function InternalCreateExcelerator(parentScope As ILifetimeScope) As Prilelia.Excelerator.Core.ExceleratorBase
            Dim excelerator = MyBase.InternalCreateExcelerator(parentScope)
            CType(ApplicationContext.GetObject("CostOfSaleCodesAPI"), Prilelia.IxleVo.CostOfSaleCodes.CostOfSaleCodesAPI).LicenceCheck = New LicenceCheckDouble()
            Return excelerator
        End Function
    End Class

    ''' <summary>The licence check the program hands the server API, as licensed.</summary>
    Public Class LicenceCheckDouble
        Implements Prilelia.API.Types.Core.ILicenceCheck

        ''' <summary>
        ''' Every product code gets a licensed, standard summary.
        ''' </summary>
        Public Function GetLicenceSummary(productCode As String) As Prilelia.API.Types.Licence.LicenceDataDTO Implements Prilelia.API.Types.Core.ILicenceCheck.GetLicenceSummary
            Return New Prilelia.API.Types.Licence.LicenceDataDTO() With {.IsLicenced = True, .LicenceType = Prilelia.API.Types.Licence.LicenceType.Standard}
        End Function

        Public ReadOnly Property LicenceType As Prilelia.API.Types.Licence.LicenceType = Prilelia.API.Types.Licence.LicenceType.Standard Implements Prilelia.API.Types.Core.ILicenceCheck.LicenceType
    End Class

    ''' <summary>
    ''' A cost of sale codes sheet in Excel: sales and stock category, description and the three accounts. The demo company's database, reset, with the connection saved as the connection
    ''' dialog saves it; the module as the add-in makes it: through its factory, in a scope like
    ''' the add-in's.
    ''' </summary>
    Public Class CostOfSaleCodesSheet
        ''' <summary>
        ''' One Excel instance is started for the fixture, and the tests share it.
        ''' </summary>
        Public ReadOnly Property Excel As New Microsoft.Office.Interop.Excel.Application()
        Public ReadOnly Property Dialogs As New AddinDialogs()
        ''' <summary>
        ''' Set once in the constructor, after the database reset, the saved connection and the
        ''' named ranges.
        ''' </summary>
        Public ReadOnly Property [Module] As Prilelia.Excelerator.CostOfSaleCodes.Excelerator

        ''' <summary>
        ''' Steps run in this order: reset the database, save the connection, name the sheet's
        ''' ranges, build the module.
        ''' </summary>
        Public Sub New()
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
                ' A failed reset throws here, so fixture construction fails and every test in the
                ' class fails with it.
                If reset.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/ixlevo-db.sh reset failed")
            End Using
            SaveConnection(Path.Combine(root, "build", "ixlevo-db", "mysqld.sock"))

            ' A new workbook's active sheet holds the data; Cell and Set read and write it.
            Dim sheet = CType(Excel.Workbooks.Add().ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            ' Each entry is "DTO field=column range";
            ' "CostOfSaleCodesDTO.SalesGLCategory=$A$2:$A$6" adds the workbook name
            ' "<sheet>__CostOfSaleCodesDTO.SalesGLCategory" referring to "=<sheet>!$A$2:$A$6",
            ' five data rows per column.
            For Each range In {"CostOfSaleCodesDTO.SalesGLCategory=$A$2:$A$6", "CostOfSaleCodesDTO.StockGLCategory=$B$2:$B$6", "CostOfSaleCodesDTO.Description=$C$2:$C$6", "CostOfSaleCodesDTO.CostOfSalesAccount=$D$2:$D$6", "CostOfSaleCodesDTO.SalesAccount=$E$2:$E$6", "CostOfSaleCodesDTO.StockAccount=$F$2:$F$6"}
                Dim parts = range.Split("="c)
                Excel.ActiveWorkbook.Names.Add(sheet.Name & "__" & parts(0), "=" & sheet.Name & "!" & parts(1))
                ' The "@" format makes Excel keep each entry as text, as typed.
                If True Then sheet.Range(parts(1)).NumberFormat = "@"
            Next

            ' A container like the add-in's: eventing, the global event handler per lifetime
            ' scope, this Excel instance and the dialogs.
            Dim addin As New ContainerBuilder()
            addin.RegisterEventing()
            addin.RegisterType(Of ExceleratorFactoryBase.GlobalEventHandler)().As(Of ExceleratorFactoryBase.GlobalEventHandler, IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            addin.RegisterInstance(Excel).As(Of Microsoft.Office.Interop.Excel.Application)()
            ' AsImplementedInterfaces registers the dialogs under each IHandleEvent they
            ' implement, so every confirmation, warning, validation result and error reaches them.
            addin.RegisterInstance(Dialogs).AsImplementedInterfaces()
            ' The factory is called through IExceleratorFactory with the built container as the
            ' parent scope.
            [Module] = CType(CType(New LicensedFactory(), IExceleratorFactory).CreateExcelerator(addin.Build()), Prilelia.Excelerator.CostOfSaleCodes.Excelerator)
            [Module].NonInteractiveMode = True
        End Sub

        ''' <summary>The demo company, saved as the connection dialog saves it (no module databases).</summary>
        Private Shared Sub SaveConnection(socket As String)
            ' The services come from the global ContainerProvider, and the dialog's service is
            ' given their connection parts.
            Dim services = CType(ContainerProvider.GetContainer().Resolve(Of Prilelia.Excelerator.Standard.Interfaces.IStandardExceleratorServicesProvider)(), StandardExceleratorServices)
            Dim dialog As New StandardExceleratorServices.S1000ConnectionService With {
                .ConnectionServices = services.ConnectionServices, .ConnectionConfig = services.ConnectionConfig, .ExcelCompaniesDAO = services.ExcelCompaniesDAO}
            ' Result blocks until the current settings are read; they are then overwritten below.
            Dim settings = dialog.GetConnectionSettings(New Prilelia.DTO.Base.Models.TaskServiceArgs()).Result
            ' The password is built as a SecureString, one character at a time.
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
            ' Every available module is listed, each with an empty second argument.
            settings.ModulesConfigurations = settings.AvailableModules.Select(Function(m) New ModuleConfiguration(m, "")).ToList()
            ' Wait blocks until the settings are saved, before the module is created.
            dialog.SaveConnectionSettings(New DBConnectionParametersArgs(settings)).Wait()
        End Sub

        ''' <summary>
        ''' Reads a cell's Value on the active sheet; Set writes one, and Nothing clears it.
        ''' </summary>
        Public Function Cell(address As String) As Object
            Return CType(Excel.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet).Range(address).Value
        End Function

        Public Sub [Set](address As String, value As Object)
            CType(Excel.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet).Range(address).Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Both tests share one fixture, sheet and database, so the second clears A2:F6 before it
    ''' starts and again when it ends.
    ''' </summary>
    Public Class CostOfSaleCodesSheetTests
        Implements IClassFixture(Of CostOfSaleCodesSheet)

        Private ReadOnly _sheet As CostOfSaleCodesSheet

        Public Sub New(sheet As CostOfSaleCodesSheet)
            _sheet = sheet
        End Sub

        <Fact>
        Public Sub ACodeIsDownloadedThenANewCodeIsSavedAndAmendedAndAnUnknownAccountFailsItsRow()
            ' The download browse is a WPF window: the codes it would return are downloaded.
            Assert.Empty(_sheet.Module.ValidateRanges())
            ' The key is the sales category followed by the stock category: "AW" is A and W, as
            ' read back from A2 and B2; "BW" and "DW" below are built the same way.
            _sheet.Module.DownloadCodes(New List(Of String) From {"AW"})
            ' Values are trimmed because the cells may hold padded text.
            Assert.Equal({"A", "W", "100-5000"}, {CStr(_sheet.Cell("A2")).Trim(), CStr(_sheet.Cell("B2")).Trim(), CStr(_sheet.Cell("D2")).Trim()})

            ' The downloaded row is overwritten by a new code (its own cost of sales account is suspended).
            _sheet.Set("A2", "B") : _sheet.Set("B2", "W") : _sheet.Set("C2", "Retail sales of widgets")
            _sheet.Set("D2", "100-2200") : _sheet.Set("E2", "200-4000") : _sheet.Set("F2", Nothing)
            _sheet.Module.SaveBatch()
            ' The save raised no validation result or error.
            Assert.Empty(_sheet.Dialogs.Faults)
            Dim api = DirectCast(_sheet.Module.MasterAPI, Prilelia.IxleVo.Distribution.Types.CostOfSales.ICostOfSaleCodesAPI)
            ' The saved code is read back through the module's server API, not from the sheet.
            Assert.Equal("200-4000", Assert.Single(api.GetData(New List(Of String) From {"BW"})).SalesAccount.Trim())

            ' Saved again with another description, the code is amended in place.
            _sheet.Set("C2", "Trade sales of widgets")
            ' Saving the same row again amends code BW rather than adding a second one.
            _sheet.Module.SaveBatch()
            Assert.Empty(_sheet.Dialogs.Faults)
            Assert.Equal("Trade sales of widgets", Assert.Single(api.GetData(New List(Of String) From {"BW"})).Description.Trim())

            ' Row 3 is the second row of the ranges, so its fault is expected with SourceId 2.
            _sheet.Set("A3", "C") : _sheet.Set("B3", "W") : _sheet.Set("E3", "100-9999")
            ' Validation only, so no row is written.
            _sheet.Module.ValidateBatch()
            Assert.Contains(_sheet.Dialogs.Faults, Function(f) f.StartsWith("SalesAccountValidator.") AndAlso f.EndsWith(":2"))
        End Sub

        <Fact>
        Public Sub WithLowContentionChosenARowSavedBeforeAFailingRowStaysSaved()
            Dim options = CType(_sheet.Module.OptionsConfigurationProvider, Prilelia.Excelerator.Types.Interfaces.IOptionsConfigurationService)
            ' Clears the data rows, removing whatever an earlier test left.
            Dim rows = CType(_sheet.Excel.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet).Range("A2:F6")
            rows.Value = Nothing
            ' The Finally block restores the option, the rows and Faults even when an assertion
            ' fails.
            Try
                ChooseLowContention(options, "True")
                _sheet.Set("A2", "D") : _sheet.Set("B2", "W") : _sheet.Set("C2", "Own use") : _sheet.Set("D2", "100-2200") : _sheet.Set("E2", "200-4000")
                _sheet.Set("A3", "E") : _sheet.Set("B3", "W") : _sheet.Set("E3", "100-9999")

                ' DW is valid and row 3's account is not; the save must handle each row on its
                ' own.
                _sheet.Module.SaveBatch()

                ' No transaction holds the first row back when the second fails.
                Dim api = DirectCast(_sheet.Module.MasterAPI, Prilelia.IxleVo.Distribution.Types.CostOfSales.ICostOfSaleCodesAPI)
                Assert.Single(api.GetData(New List(Of String) From {"DW"}))
                ' The fault is reported against the second row.
                Assert.Contains(_sheet.Dialogs.Faults, Function(f) f.EndsWith(":2"))
            Finally
                ChooseLowContention(options, "False")
                rows.Value = Nothing
                _sheet.Dialogs.Faults.Clear()
            End Try
        End Sub

        ''' <summary>The module's Low Contention option, saved as its options dialog saves it.</summary>
        Private Shared Sub ChooseLowContention(options As Prilelia.Excelerator.Types.Interfaces.IOptionsConfigurationService, value As String)
            ' All options are read, one is changed by its key and all are saved back; First throws
            ' if the key is absent.
            Dim all = options.GetAllOptions()
            all.First(Function(o) o.Key = "CostOfSaleCodesExceleratorLowContention").KeyValue = value
            options.SaveOptions(all)
        End Sub
    End Class
End Namespace
