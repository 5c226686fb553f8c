Imports System.Diagnostics
Imports System.IO
Imports Autofac
Imports Autofac.Events
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.IxleVo.Standard
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.Sage1000.UI.Models
Imports Prilelia.Sage1000.UI.Services
Imports Excel = Microsoft.Office.Interop.Excel

Namespace IxleVoPOReceiptsClient

    ''' <summary>What the add-in's dialogs answer: confirmations as set; messages are kept.</summary>
    Public Class AddinDialogs
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of IClientUIEvent)

        ''' <summary>
        ''' The answer given to every confirmation; it defaults to yes.
        ''' </summary>
        Public Property Answer As Boolean = True
        Public ReadOnly Property Shown As New List(Of IClientUIEvent)

        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            e.Result = Answer
        End Sub

        ''' <summary>
        ''' Records every client UI event in order. Tests pick out the kinds they care about with
        ''' OfType.
        ''' </summary>
        Public Sub Handle(e As IClientUIEvent) Implements IHandleEvent(Of IClientUIEvent).Handle
            Shown.Add(e)
        End Sub
    End Class

    ''' <summary>The licence check the program hands the server API, as licensed or not.</summary>
    ''' <summary>The same, with the program's own licence check, which finds no licence here.</summary>
    Public Class ProgramLicenceSheet
        Inherits POReceiptSheet
        Public Sub New()
            ' Passing True tells the factory to leave the program's own licence check on the
            ' server API.
            MyBase.New(True)
        End Sub
    End Class

    Public Class LicenceCheckDouble
        Implements Prilelia.API.Types.Core.ILicenceCheck

        ''' <summary>
        ''' Whatever this property holds is reported as IsLicenced for every product code.
        ''' </summary>
        Public Property Licensed As Boolean = True

        Public Function GetLicenceSummary(productCode As String) As Prilelia.API.Types.Licence.LicenceDataDTO Implements Prilelia.API.Types.Core.ILicenceCheck.GetLicenceSummary
            Return New Prilelia.API.Types.Licence.LicenceDataDTO() With {.IsLicenced = Licensed, .LicenceType = Prilelia.API.Types.Licence.LicenceType.Standard}
        End Function

        Public ReadOnly Property LicenceType As Prilelia.API.Types.Licence.LicenceType = Prilelia.API.Types.Licence.LicenceType.Standard Implements Prilelia.API.Types.Core.ILicenceCheck.LicenceType
    End Class

    ''' <summary>The module's factory, with the server API's licence check behind the double.</summary>
    Public Class LicensedFactory
        Inherits POReceipts.ExceleratorFactory

        Public Property Licence As New LicenceCheckDouble()
        Public Property UseProgramLicence As Boolean

        Protected Overrides Function InternalCreateExcelerator(parentScope As ILifetimeScope) As Prilelia.Excelerator.Core.ExceleratorBase
            Dim receipts = MyBase.InternalCreateExcelerator(parentScope)
            ' Unless UseProgramLicence is set, the POReceiptsAPI object in the application context
            ' gets this double as its licence check. The swap happens only after the base factory
            ' has made the module.
            If Not UseProgramLicence Then CType(ApplicationContext.GetObject("POReceiptsAPI"), Prilelia.IxleVo.POReceipts.POReceiptsAPI).LicenceCheck = Licence
            Return receipts
        End Function
    End Class

    ''' <summary>
    ''' The demo company's database, reset, with the connection saved as the connection dialog saves
    ''' it; Excel with a receipt sheet; and the PO receipts module as the add-in makes it: through
    ''' its factory, in a scope like the add-in's module scope.
    ''' </summary>
    Public Class POReceiptSheet
        Public ReadOnly Property Excel As New Excel.Application()
        Public ReadOnly Property Dialogs As New AddinDialogs()
        Public ReadOnly Property Receipts As POReceipts.Excelerator
        Public ReadOnly Property Sheet As Excel.Worksheet
        Public ReadOnly Property Factory As New LicensedFactory()

        Public Sub New()
            ' xUnit calls this parameterless constructor for the shared fixture, so the module
            ' runs behind the licence double.
            Me.New(False)
        End Sub

        Protected Sub New(useProgramLicence As Boolean)
            ' Set before the factory is used at the end of the constructor, because
            ' InternalCreateExcelerator reads this flag there.
            Factory.UseProgramLicence = useProgramLicence
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            ' Starting from the test output folder, each pass drops one trailing folder until it
            ' reaches the folder that holds scripts/ixlevo-db.sh.
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            ' Runs the reset script with bash from that folder and waits for it to finish. A
            ' non-zero exit code throws, so the fixture fails before any test runs against an
            ' unreset database.
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
                If reset.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/ixlevo-db.sh reset failed")
            End Using
            ' The connection points at the socket path under the build folder of that same root.
            SaveConnection(Path.Combine(root, "build", "ixlevo-db", "mysqld.sock"))

            Sheet = CType(Excel.Workbooks.Add().ActiveSheet, Excel.Worksheet)
            ' Header fields map to single cells (B1, B2 and B3); line fields span rows 5 to 8, so
            ' a receipt holds at most four lines.
            For Each range In {("POReceiptBatchDTO.Supplier", "$B$1"), ("POReceiptDTO.PONumber", "$B$2"),
                               ("POReceiptDTO.POLineNumber", "$A$5:$A$8"), ("POReceiptDTO.PODetail.Warehouse", "$B$5:$B$8"),
                               ("POReceiptDTO.PODetail.Product", "$C$5:$C$8"), ("POReceiptDetailDTO.ReceivedQty", "$D$5:$D$8"),
                               ("POReceiptDetailDTO.OutStandingQty", "$E$5:$E$8"), ("POReceiptDTO.Price", "$F$5:$F$8"),
                               ("POReceiptBatchDTO.TransactionNo", "$B$3")}
                ' Adds a workbook name "<sheet>__<path>" that refers to the given absolute
                ' address.
                Excel.ActiveWorkbook.Names.Add(Sheet.Name & "__" & range.Item1, "=" & Sheet.Name & "!" & range.Item2)
            Next

            Dim addin As New ContainerBuilder()
            addin.RegisterEventing()
            addin.RegisterType(Of ExceleratorFactoryBase.GlobalEventHandler)().As(Of ExceleratorFactoryBase.GlobalEventHandler, IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            addin.RegisterInstance(Excel).As(Of Excel.Application)()
            ' Dialogs is registered both for confirmations and for every client UI event, so the
            ' same instance answers the one and records the other.
            addin.RegisterInstance(Dialogs).As(Of IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of IClientUIEvent))()
            ' The module is created once per fixture, so every test in a class works with the same
            ' module and the same sheet.
            Receipts = CType(CType(Factory, IExceleratorFactory).CreateExcelerator(addin.Build()), POReceipts.Excelerator)
        End Sub

        ''' <summary>The demo company, saved as the connection dialog saves it (no module databases).</summary>
        Private Shared Sub SaveConnection(socket As String)
            ' Resolves the services provider from the global container and casts it to its
            ' concrete type to reach its connection parts.
            Dim services = CType(ContainerProvider.GetContainer().Resolve(Of Prilelia.Excelerator.Standard.Interfaces.IStandardExceleratorServicesProvider)(), StandardExceleratorServices)
            ' Builds the connection service the way the dialog does, sharing the provider's
            ' connection services, connection config and companies DAO.
            Dim dialog As New StandardExceleratorServices.S1000ConnectionService With {
                .ConnectionServices = services.ConnectionServices, .ConnectionConfig = services.ConnectionConfig, .ExcelCompaniesDAO = services.ExcelCompaniesDAO}
            ' Starts from the current settings, so any field not set below keeps its value.
            Dim settings = dialog.GetConnectionSettings(New Prilelia.DTO.Base.Models.TaskServiceArgs()).Result
            ' The password has to be a SecureString, so it is filled one character at a time.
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
            ' Rebuilds the module list from AvailableModules, giving each available module a
            ' configuration.
            settings.ModulesConfigurations = settings.AvailableModules.Select(Function(m) New ModuleConfiguration(m, "")).ToList()
            ' Blocks until the settings are stored, because the module created next reads them.
            dialog.SaveConnectionSettings(New DBConnectionParametersArgs(settings)).Wait()
        End Sub

        ''' <summary>Types a value into a cell, as a user does: the cell is selected, then changed.</summary>
        Public Sub Type(address As String, value As Object)
            ' Selects the cell before changing it, so the module sees the same order of events as
            ' when a user edits the cell.
            Sheet.Range(address).Select()
            Sheet.Range(address).Value = value
        End Sub

        Public Function Cell(address As String) As Object
            Return Sheet.Range(address).Value
        End Function
    End Class
End Namespace
