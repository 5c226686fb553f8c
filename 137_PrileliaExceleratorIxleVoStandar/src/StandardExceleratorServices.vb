' Opens the Sage 1000 connection dialog and backs it with a service that moves connection settings
' between a configuration section and the dialog's models. EnterConnection passes its
' configuration, connection services and companies DAO to a new S1000ConnectionService, wraps that
' service in a ConnectionViewModel and shows the form modally. The load methods copy section
' values into models on a worker thread. The save methods change the section on the calling thread
' and run only SaveSection on a worker. Connection tests and the company list both go through
' OpenConnection, which builds a connection from the same details the section stores.
Imports System.Threading.Tasks
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.Services.Base
Imports Prilelia.Sage1000.UI.Models
Imports Prilelia.Sage1000.UI.Services
Imports Prilelia.Sage1000.UI.ViewModels
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Constants
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports System.Security
Imports System.Runtime.InteropServices
Imports DBConnectionModel = Prilelia.Sage1000.UI.Models.DBConnectionModel
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Prilelia.Excelerator.Services.Base.Configuration

''' <summary>
''' These properties are passed as they stand to the dialog's service, so they must be set before
''' EnterConnection is called.
''' </summary>
Public Class StandardExceleratorServices
	Implements Excelerator.Standard.Interfaces.IStandardExceleratorServicesProvider
	Public Property ExcelCompaniesDAO As Data.IExcelCompaniesDAO
	Public Property ConnectionConfig As Configuration.IConnectionConfig
	Public Property ConnectionServices As IConnectionServices
	Public Property MasterConnection As MasterConnection

	''' <summary>
	''' Blocks until the form closes and returns nothing, so the user's changes reach configuration
	''' only through the service's save methods.
	''' </summary>
	Public Sub EnterConnection() _
		Implements Excelerator.Standard.Interfaces.IStandardExceleratorServicesProvider.EnterConnection
		Dim connectionForm = New Prilelia.Sage1000.UI.Views.ConnectionEntryForm()
		Dim connectionService = New S1000ConnectionService() With {
			.ConnectionServices = Me.ConnectionServices,
			.ConnectionConfig = Me.ConnectionConfig,
			.ExcelCompaniesDAO = Me.ExcelCompaniesDAO
			}

		Dim connectionViewModel As New ConnectionViewModel() With {.Sage1000ConnectionService = connectionService}

		connectionForm.ShowDialog(connectionViewModel)
	End Sub

	''' <summary>
	''' Every method works on the section returned by ConnectionConfig.GetSection, so
	''' ConnectionConfig must be set before any of them runs.
	''' </summary>
	Public Class S1000ConnectionService
		Implements ISage1000ConnectionService

		Public Property ExcelCompaniesDAO As Data.IExcelCompaniesDAO

		Public Property ConnectionConfig As Configuration.IConnectionConfig
		Public Property ConnectionServices As IConnectionServices
		Public Property MasterConnection As MasterConnection

		Private Sub CopyFromDBConnection(dbConnModel As DBConnectionModel, dbConn As DBConnectionDetails)
			' The model holds the password only as a SecureString, so the stored plain-text
			' password is appended to one character by character.
			Dim secureString As New System.Security.SecureString()
			dbConn.Password.ToCharArray().ToList().ForEach(AddressOf secureString.AppendChar)
			dbConnModel.Database = dbConn.DatabaseName
			dbConnModel.IntegratedSecurity = dbConn.UseTrusted
			dbConnModel.Password = secureString
			dbConnModel.Server = dbConn.Server
			dbConnModel.UserName = dbConn.UserName
			dbConnModel.SavePassword = dbConn.SavePassword
			dbConnModel.MultiSubnetFailover = dbConn.MultiSubnetFailover
		End Sub

		''' <summary>
		''' Copies the SecureString into unmanaged memory and builds a managed string from it. The
		''' Finally block then zeroes and frees the unmanaged copy, so the plain text survives only
		''' in the returned string.
		''' </summary>
		Private Function SecureStringToString(value As SecureString) As String
			Dim bstr As IntPtr = IntPtr.Zero
			Try
				bstr = Marshal.SecureStringToGlobalAllocUnicode(value)
				Return Marshal.PtrToStringUni(bstr)
			Finally
				Marshal.ZeroFreeGlobalAllocUnicode(bstr)
			End Try
		End Function

		Public Function GetConnectionSettings(serviceArgs As TaskServiceArgs) As Task(Of ExtDBConnectionModel) _
			Implements ISage1000ConnectionService.GetConnectionSettings
			' The token cancels the task only if it fires before the delegate starts. Once reading
			' has begun, the work runs to the end.
			Return Task.Run(Function()
								Dim dbConnModel As New ExtDBConnectionModel
								Dim section = Me.ConnectionConfig.GetSection()
								Dim dbConn As Configuration.SageConnectionConfig = section.SageConnectionConfig
								CopyFromDBConnection(dbConnModel, dbConn)
								dbConnModel.UseMasterConnection = section.UseMaster
								dbConnModel.SelectedCompany = section.MasterCompanyName
								dbConnModel.AvailableModules = dbConn.AvailableModules.ToList()
								dbConnModel.ModulesConfigurations = New List(Of ModuleConfiguration)()
								' Each module's enum name becomes the string key of its
								' ModuleConfiguration. SaveConnectionSettings matches against
								' these same strings.
								For Each currModuleConfig As SageModuleConfig In dbConn.ModuleConfigList
									dbConnModel.ModulesConfigurations.Add(
										New ModuleConfiguration(currModuleConfig.ModuleName.ToString(),
																currModuleConfig.ModulePrefix))

								Next

								Return dbConnModel
							End Function, serviceArgs.Token)
		End Function

		Public Function GetMasterConnectionSettings(serviceArgs As TaskServiceArgs) As Task(Of DBConnectionModel) _
			Implements ISage1000ConnectionService.GetMasterConnectionSettings
			Return Task.Run(Function()
								' Only the base connection fields are filled. The extended ones
								' keep their defaults.
								Dim dbConnModel As DBConnectionModel = New ExtDBConnectionModel
								Dim dbConn = Me.ConnectionConfig.GetSection().MasterConnectionConfig
								CopyFromDBConnection(dbConnModel, dbConn)
								Return dbConnModel
							End Function, serviceArgs.Token)
		End Function

		Public Function SaveUseMasterSettings(serviceArgs As UseMasterParametersArgs) As Task _
			Implements ISage1000ConnectionService.SaveUseMasterSettings
			' The section is read and changed on the calling thread. Only writing it out runs on
			' the worker.
			Dim section = Me.ConnectionConfig.GetSection()
			Dim dbConn As DBConnectionDetails = section.SageConnectionConfig
			section.UseMaster = serviceArgs.UseMasterConnection
			Return Task.Run(Sub() Me.ConnectionConfig.SaveSection(section), serviceArgs.Token)
		End Function

		Public Function SaveConnectionSettings(serviceArgs As DBConnectionParametersArgs) As Task _
			Implements ISage1000ConnectionService.SaveConnectionSettings
			' The dialog must pass an ExtDBConnectionModel here. Any other model type makes the
			' cast throw InvalidCastException.
			Dim model = CType(serviceArgs.ConnectionParams, ExtDBConnectionModel)
			Dim section = Me.ConnectionConfig.GetSection()
			Dim dbConn As Configuration.SageConnectionConfig = section.SageConnectionConfig
			section.UseMaster = model.UseMasterConnection
			section.MasterCompanyName = model.SelectedCompany
			CopyModelToSection(dbConn, serviceArgs.ConnectionParams)

			' Modules is rebuilt from scratch, so a module whose data source is now blank drops
			' out of the saved list.
			dbConn.Modules.Clear()
			For Each currModuleName In dbConn.AvailableModules
				' First throws if the model has no entry for an available module, so
				' ModulesConfigurations must cover every name in AvailableModules.
				Dim currDataSource =
					model.ModulesConfigurations.Where(Function(x) x.Module = currModuleName).First()
				If Not String.IsNullOrWhiteSpace(currDataSource.DataSource) Then
					' The module string is mapped back to its enum by comparing names. For
					' example, an entry whose Module equals an enum member's name and whose
					' DataSource is "DS1" adds one ModuleConfig for that member. A string that
					' matches no member adds nothing.
					For Each currModule In [Enum].GetValues(GetType(SageModules))
						If currModule.ToString() = currDataSource.Module Then
							Dim enumModule = CType(currModule, SageModules)
							dbConn.Modules.Add(New ModuleConfig(enumModule, currDataSource.DataSource))
						End If
					Next
				End If
			Next

			Return Task.Run(Sub() Me.ConnectionConfig.SaveSection(section), serviceArgs.Token)
		End Function

		''' <summary>
		''' Always records SQL Server as the database type. When integrated security is on, UserName
		''' and Password keep whatever the details already held.
		''' </summary>
		Private Sub CopyModelToSection(section As DBConnectionDetails, model As DBConnectionModel)
			With section
				.Server = model.Server
				.DatabaseType = DatabaseTypeEnum.SqlServer
				.DatabaseName = model.Database
				.UseTrusted = model.IntegratedSecurity
				If Not model.IntegratedSecurity Then
					.UserName = model.UserName
					.Password = SecureStringToString(model.Password)
				End If
				.SavePassword = model.SavePassword
				.MultiSubnetFailover = model.MultiSubnetFailover
			End With
		End Sub

		''' <summary>
		''' Only the master details change here. UseMaster and the selected company stay as stored.
		''' </summary>
		Public Function SaveMasterConnectionSettings(serviceArgs As DBConnectionParametersArgs) As Task _
			Implements ISage1000ConnectionService.SaveMasterConnectionSettings
			Dim section = Me.ConnectionConfig.GetSection()
			CopyModelToSection(section.MasterConnectionConfig, serviceArgs.ConnectionParams)
			Return Task.Run(Sub() Me.ConnectionConfig.SaveSection(section), serviceArgs.Token)
		End Function

		Public Async Function TestConnection(testConnectionArgs As DBConnectionParametersArgs _
			) As Task(Of DBConnectionParametersArgs) _
			Implements ISage1000ConnectionService.TestConnection
			' A database named "error" adds a validation message but still goes on to a real
			' connection attempt. A database named "exception" throws before any connection is
			' made.
			If testConnectionArgs.ConnectionParams.Database = "error" Then
				testConnectionArgs.ValidationResults.Add(
					New ErrorMessageDTO() With {.Description = "Invalid test result"})
			End If

			If testConnectionArgs.ConnectionParams.Database = "exception" Then
				Throw New Exception("An exception thrown from the test async service")
			End If

			' OpenConnection already records open failures in ValidationResults, so a Nothing
			' result needs no further handling here.
			Dim dbConn = Await OpenConnection(testConnectionArgs)
			If dbConn IsNot Nothing Then
				dbConn.Close()
			End If

			Return testConnectionArgs
		End Function

		Private Async Function OpenConnection(dbConnectionParametersArgs As DBConnectionParametersArgs _
			) As Task(Of System.Data.Common.DbConnection)
			' The connection is opened as the company's connections are: through the provider of the
			' connection details.
			Dim details As New DBConnectionDetails
			' Copying into a fresh details object lets the provider and connection string be built
			' exactly as for saved settings, without touching the stored section.
			CopyModelToSection(details, dbConnectionParametersArgs.ConnectionParams)
			Dim provider = Spring.Data.Common.DbProviderFactory.GetDbProvider(details.Provider)
			provider.ConnectionString = details.GetConnectionString()
			Dim dbConn = CType(provider.CreateConnection(), System.Data.Common.DbConnection)

			Try
				Await dbConn.OpenAsync(dbConnectionParametersArgs.Token)
				Return dbConn
			Catch ex As System.Data.Common.DbException
				dbConnectionParametersArgs.ValidationResults.Add(
					New ErrorMessageDTO() With {.Description = ex.Message})

				Return Nothing
			End Try
		End Function

		Public Async Function GetCompanies(serviceArgs As DBConnectionParametersArgs _
			) As Task(Of List(Of IDDescriptionViewModel)) _
			Implements ISage1000ConnectionService.GetCompanies
			Dim results As New List(Of IDDescriptionViewModel)
			Dim dbConn = Await OpenConnection(serviceArgs)
			If dbConn IsNot Nothing Then
				Try
					Using cmd = dbConn.CreateCommand()
						' Both columns are read with GetString, so a NULL in either one throws
						' instead of being skipped.
						cmd.CommandText = "SELECT Company, Description FROM ExcelCompanies"
						Dim dr As System.Data.Common.DbDataReader
						dr = Await cmd.ExecuteReaderAsync(serviceArgs.Token)
						While dr.Read
							results.Add(New IDDescriptionViewModel(dr.GetString(0), dr.GetString(1)))
						End While
					End Using
				Catch ex As System.Data.Common.DbException
					' On a query failure, the companies already read are kept and the message is
					' added. The connection is still closed below.
					serviceArgs.ValidationResults.Add(
						New ErrorMessageDTO() With {.Description = ex.Message})
				End Try

				dbConn.Close()
			End If

			' An empty list means either that the table has no rows or that a failure was recorded
			' in ValidationResults.
			Return results
		End Function
	End Class

End Class
