' Metadata-driven nominal account browse: the base class builds columns from metadataFunc and rows
' from getDataFunc. This class turns on multi-selection, runs selected-data fetches on the thread
' pool, sets six default columns and adds the nominal account field to the mandatory list.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports System.Threading.Tasks
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.CodeAndName

Namespace Prilelia.Excelerator.Sage200.Finance.Browses

	Public Class NominalAccountsNew
		Inherits BrowseMetadataFeedBased


		Public Sub New(getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), settingsService As Interfaces.ISettingsService, settingsFileName As String)
			MyBase.New(getDataFunc, metadataFunc, settingsService, settingsFileName)
		End Sub


		Protected Overrides Function GetAllowMultiSelection() As Boolean
			Return True
		End Function

		Protected Overrides ReadOnly Property GetSelectedDataFunc As Func(Of BrowseGetDataArgs, Task(Of List(Of Object)))
			Get
				' Task.Run moves the synchronous _getDataFunc call onto a pool thread, so the
				' caller gets a Task rather than blocking.
				Return Function(getDataArgs As BrowseGetDataArgs) Task.Run(Function() _getDataFunc(getDataArgs))
			End Get
		End Property

		Protected Overrides Function SetDefaultFields(allFields As IEnumerable(Of BrowseMetadata)) As IDictionary(Of String, Integer)
			' Values are column positions, 1 for AccountNumber through 6 for Balance;
			' SetDefaultFieldsToList matches these names against allFields.
			Dim fields As New Dictionary(Of String, Integer)
			fields.Add("AccountNumber", 1)
			fields.Add("AccountCostCentre", 2)
			fields.Add("AccountDepartment", 3)
			fields.Add("AccountName", 4)
			fields.Add("AccountType", 5)
			fields.Add("Balance", 6)

			Return SetDefaultFieldsToList(allFields, fields)
		End Function

		Protected Overrides ReadOnly Property MandatoryFields As List(Of String)
			Get
				Dim fields As List(Of String) = MyBase.MandatoryFields
				' The nominal account field is appended to whatever list the base returns.
				fields.AddRange(New String() {BrowseSchema.NominalAccountSchema.NominalAccount})
				Return fields
			End Get
		End Property

	End Class
End Namespace
