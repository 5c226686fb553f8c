Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Designer
Imports System.Configuration
Imports Prilelia.Excelerator.Configuration

Namespace Prilelia.Excelerator.Configuration
''' <summary>
''' Declares three Get/Save pairs for separate settings groups, on top of the spreadsheet IO
''' configuration contract it inherits.
''' </summary>
Public Interface IExConfiguration
    Inherits ISpreadsheetIOConfigurationProvider

#Region " Public Methods "
    ''' <summary>
    ''' Map that points configuration at the user's config file.
    ''' </summary>
    Function UserConfigFileMap() As ExeConfigurationFileMap

    ''' <summary>
    ''' Each Save method takes the same type that its matching Get returns.
    ''' </summary>
    Function GetExceleratorSettings() As ExceleratorSettings
    Sub SaveExceleratorSettings(exSettings As ExceleratorSettings)


    ''' <summary>
    ''' Designer settings are exchanged as an ExtendedRangeAttributes object.
    ''' </summary>
    Function GetDesignerSettings() As ExtendedRangeAttributes
    Sub SaveDesignerSettings(exRangeAttributes As ExtendedRangeAttributes)

    Function GetApplicationSettings() As ApplicationSection
    Sub SaveApplicationSettings(appSection As ApplicationSection)

#End Region ' Public Methods

End Interface
End Namespace
