Imports System.Configuration
Imports Prilelia.Excelerator.Shared.Configuration

Namespace Prilelia.Excelerator.Sage200.Shared.Browse

	''' <summary>
	''' An extension point for configuration (currently only config from file is supported).
	''' </summary>
	Public Interface IAvailableBrowseConfigurationService

		''' <summary>
		''' Returns a config section containing the available fields.
		''' </summary>
		Function GetConfig() As BrowseFieldsSettingsSection

		''' <summary>
		''' Saves the selected fields to config.
		''' </summary>
		Sub SaveConfig(config As BrowseFieldsSettingsSection)

	End Interface

	''' <summary>
	''' An implementation which just reads and writes fields config from file and does not target any particular configuration defaults/overriding.
	''' </summary>
	<CLSCompliant(False)>
	Public Class AvailableBrowseConfigurationService
		Implements IAvailableBrowseConfigurationService

		Private ReadOnly _AvailableBrowseConfigService As IConfigurationService(Of BrowseFieldsSettingsSection)
		Private ReadOnly _BrowseFieldBackupService As IConfigurationBackupService(Of BrowseFieldsSettingsSection)

		''' <summary>
		''' SaveConfig backs up through the backup service, which is created for file-based services only.
		''' </summary>
		Public Sub New(sectionName As String)
			Me.New(New AvailableBrowseConfigService(sectionName))
			_BrowseFieldBackupService = New AvailableBrowseFieldConfigBackupService(sectionName)
		End Sub

		Public Sub New(service As IConfigurationService(Of BrowseFieldsSettingsSection))
			_AvailableBrowseConfigService = service
			Dim fileService As AvailableBrowseConfigService = TryCast(service, AvailableBrowseConfigService)
			If fileService IsNot Nothing Then
				_BrowseFieldBackupService = New AvailableBrowseFieldConfigBackupService(fileService.SectionName)
			End If

		End Sub

		Public Function GetConfig() As BrowseFieldsSettingsSection Implements IAvailableBrowseConfigurationService.GetConfig
			Return _AvailableBrowseConfigService.GetConfig()
		End Function

		Public Sub SaveConfig(config As BrowseFieldsSettingsSection) Implements IAvailableBrowseConfigurationService.SaveConfig
			BackupConfig()
			_AvailableBrowseConfigService.SaveConfig(config)
		End Sub

		Private Sub BackupConfig()

			' Only a file-based service has a backup service; any other service is saved without a backup.
			If _BrowseFieldBackupService Is Nothing Then Return
			Dim sectionName As String = DirectCast(_AvailableBrowseConfigService, AvailableBrowseConfigService).SectionName

			' A backup is written only while the backup has no fields, so the first section read
			' from file before any save is kept and later saves never replace it.
			If Not _BrowseFieldBackupService.GetConfig.BackupFields.AvailableFields.Any() Then
				_BrowseFieldBackupService.SaveConfig(AvailableBrowseConfigService.LoadSectionFromFile(sectionName))
			End If
		End Sub

	End Class


	<CLSCompliant(False)>
	Public Class AvailableBrowseFieldConfigBackupService
		Inherits AvailableBrowseConfigService
		Implements IConfigurationBackupService(Of BrowseFieldsSettingsSection)

		Public Sub New(sectionName As String)
			' Reads and writes the same section, but in BackupFileName rather than the default
			' file, so the backup sits beside the live settings.
			MyBase.New(sectionName, BackupFileName)
		End Sub

		''' <summary>
		''' Shadows so that interface calls go to the base section logic with the backup file name.
		''' </summary>
		Public Shadows Function GetConfig() As BrowseFieldsSettingsSection Implements IConfigurationBackupService(Of BrowseFieldsSettingsSection).GetConfig
			Return MyBase.GetConfig()
		End Function

		Public Shadows Sub SaveConfig(config As BrowseFieldsSettingsSection) Implements IConfigurationBackupService(Of BrowseFieldsSettingsSection).SaveConfig
			MyBase.SaveConfig(config)
		End Sub

	End Class
End Namespace
