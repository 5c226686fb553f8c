' Loads and stores spreadsheet IO settings as an ISpreadsheetIOConfiguration, so
' SaveSpreadsheetIOSettings takes the same kind of object that GetSpreadsheetIOSettings returns.
Imports Prilelia.Excelerator.Interfaces

Namespace Prilelia.Excelerator.Configuration
Public Interface ISpreadsheetIOConfigurationProvider

#Region " Public Methods "

    Function GetSpreadsheetIOSettings() As ISpreadsheetIOConfiguration
    Sub SaveSpreadsheetIOSettings(exRangeAttributes As ISpreadsheetIOConfiguration)

#End Region ' Public Methods

End Interface
End Namespace
