Imports System.Diagnostics
Imports System.IO
Imports Prilelia.Excelerator.IxleVo.Standard
Imports Prilelia.Sage1000.UI.Models
Imports Xunit

Namespace IxleVoStandard

    ''' <summary>
    ''' The demo company's database, reset, and the connection dialog's service as the add-in's
    ''' container joins it. The test assembly's App.config (tests/VB/App.config) sends the SQL Server provider to MariaDB.
    ''' </summary>
    Public Class StandardDatabase
        Public ReadOnly Property Socket As String
        Public ReadOnly Property Services As StandardExceleratorServices

        Public Sub New()
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
                If reset.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/ixlevo-db.sh reset failed")
            End Using
            Socket = Path.Combine(root, "build", "ixlevo-db", "mysqld.sock")
            Services = CType(ContainerProvider.GetContainer().Resolve(Of Prilelia.Excelerator.Standard.Interfaces.IStandardExceleratorServicesProvider)(), StandardExceleratorServices)
        End Sub

        ''' <summary>The dialog's service, made as EnterConnection makes it.</summary>
        Public Function ConnectionService() As StandardExceleratorServices.S1000ConnectionService
            Return New StandardExceleratorServices.S1000ConnectionService With {
                .ConnectionServices = Services.ConnectionServices, .ConnectionConfig = Services.ConnectionConfig, .ExcelCompaniesDAO = Services.ExcelCompaniesDAO}
        End Function

        ''' <summary>What the dialog sends: the demo database, and a database for each module as given.</summary>
        Public Function Model(password As String, ParamArray moduleDatabases As String()) As ExtDBConnectionModel
            Dim settings = ConnectionService().GetConnectionSettings(New Prilelia.DTO.Base.Models.TaskServiceArgs()).Result
            Dim secret As New System.Security.SecureString()
            For Each c In password
                secret.AppendChar(c)
            Next
            settings.Server = Socket
            settings.Database = "ixlevo"
            settings.UserName = "ixlevo"
            settings.Password = secret
            settings.IntegratedSecurity = False
            settings.UseMasterConnection = False
            settings.ModulesConfigurations = settings.AvailableModules.Select(Function(m, i) New ModuleConfiguration(m, If(i < moduleDatabases.Length, moduleDatabases(i), ""))).ToList()
            Return settings
        End Function

        ''' <summary>The company's connection as the modules' configuration provider hands it out.</summary>
        Public Function ConfigProvider() As StandardConfigProvider
            Return New StandardConfigProvider With {.ConnectionConfig = Services.ConnectionConfig, .ConnectionServices = Services.ConnectionServices}
        End Function
    End Class

    <CollectionDefinition("IxleVo standard")>
    Public Class StandardCollection
        Implements ICollectionFixture(Of StandardDatabase)
    End Class
End Namespace
