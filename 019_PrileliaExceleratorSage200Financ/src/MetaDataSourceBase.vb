' Abstract base that carries the collaborators a derived data source works with, such as
' spreadsheet access, browse metadata and services, settings and options configuration. It holds
' no logic: nothing is created, defaulted or checked here. Each property stays Nothing until a
' caller or a subclass assigns it, so those must be set before any derived code reads them.
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.BrowseMetadata

Namespace Prilelia.Excelerator.Sage200.Finance
	''' <summary>
	''' MustInherit, so it can only be used through a derived data source, which supplies all
	''' behaviour.
	''' </summary>
	Public MustInherit Class MetaDataSourceBase

		Private _Excelerator As ExceleratorBase
		''' <summary>
		''' The getters and setters only read and write their fields. A reassignment is visible to
		''' later reads, but no change notification is raised.
		''' </summary>
		Public Property Excelerator() As ExceleratorBase
			Get
				Return Me._Excelerator
			End Get
			Set(ByVal value As ExceleratorBase)
				Me._Excelerator = value
			End Set
		End Property

		Private _SpreadsheetIOAPI As SpreadsheetIOAPI
		Public Property SpreadsheetIOAPI() As SpreadsheetIOAPI
			Get
				Return Me._SpreadsheetIOAPI
			End Get
			Set(ByVal value As SpreadsheetIOAPI)
				Me._SpreadsheetIOAPI = value
			End Set
		End Property

		Private _BrowseMetadataProvider As IBrowseMetadataProvider
		Public Property BrowseMetadataProvider() As IBrowseMetadataProvider
			Get
				Return Me._BrowseMetadataProvider
			End Get
			Set(ByVal value As IBrowseMetadataProvider)
				Me._BrowseMetadataProvider = value
			End Set
		End Property

		Private _BrowseServicesServer As IBrowseServicesServer
		Public Property BrowseServicesServer() As IBrowseServicesServer
			Get
				Return Me._BrowseServicesServer
			End Get
			Set(ByVal value As IBrowseServicesServer)
				Me._BrowseServicesServer = value
			End Set
		End Property

		Private _BrowseSettingsService As ISettingsService
		Public Property BrowseSettingsService() As ISettingsService
			Get
				Return Me._BrowseSettingsService
			End Get
			Set(ByVal value As ISettingsService)
				Me._BrowseSettingsService = value
			End Set
		End Property

		Private _OptionsConfigurationProvider As IOptionsConfigurationProvider
		Public Property OptionsConfigurationProvider() As IOptionsConfigurationProvider
			Get
				Return Me._OptionsConfigurationProvider
			End Get
			Set(ByVal value As IOptionsConfigurationProvider)
				Me._OptionsConfigurationProvider = value
			End Set
		End Property

	End Class
End Namespace
